// Stand-in for Excel-DNA's ExcelDna.Integration (not served by any registry): worksheet functions
// whose value arrives later, in place of Excel's real-time data (RTD) topics.
using System;
using System.Collections.Generic;
using System.Linq;

namespace ExcelDna.Integration
{
	public interface IExcelObserver
	{
		void OnNext(object value);

		void OnError(Exception exception);

		void OnCompleted();
	}

	public interface IExcelObservable
	{
		IDisposable Subscribe(IExcelObserver observer);
	}

	public static class ExcelAsyncUtil
	{
		private static readonly Dictionary<TopicKey, Topic> topics = new Dictionary<TopicKey, Topic>();
		private static readonly Queue<Action> macros = new Queue<Action>();

		/// <summary>
		/// Raised, on the thread that gives the value, each time a topic gets a new value (OnNext or
		/// OnError). It lists the cells that observed the topic: the host calculates them again, as
		/// Excel does when a real-time topic is updated, and they then read the new value.
		/// </summary>
		public static event Action<ExcelReference[]> ValueChanged;

		/// <summary>
		/// One topic per function name and parameter values. The first call for a topic subscribes to
		/// the observable that the source makes; every call returns the topic's latest value, which is
		/// #N/A until the observable gives one. A completed topic keeps its last value. A failed one
		/// holds #VALUE!.
		/// </summary>
		public static object Observe(string callerFunctionName, object callerParameters, Func<IExcelObservable> observableSource)
		{
			TopicKey key = new TopicKey(callerFunctionName, callerParameters);
			Topic topic;
			bool isNew;
			lock (topics)
			{
				isNew = !topics.TryGetValue(key, out topic);
				if (isNew)
				{
					topic = new Topic();
					topics.Add(key, topic);
				}
				if (XlCall.Caller != null && !topic.Callers.Contains(XlCall.Caller))
				{
					topic.Callers.Add(XlCall.Caller);
				}
			}
			if (isNew)
			{
				try
				{
					observableSource().Subscribe(topic);
				}
				catch (Exception e)
				{
					topic.OnError(e);
				}
			}
			return topic.Value;
		}

		/// <summary>
		/// Queues an action to run as a macro once Excel is out of the calculation, where a function may
		/// not change the sheet.
		/// </summary>
		public static void QueueAsMacro(Action action)
		{
			lock (macros)
			{
				macros.Enqueue(action);
			}
		}

		/// <summary>
		/// The host calls this when a calculation is over: it runs the queued macros in their order,
		/// with those that they queue in turn.
		/// </summary>
		public static void RunQueuedMacros()
		{
			while (true)
			{
				Action macro;
				lock (macros)
				{
					if (macros.Count == 0)
					{
						return;
					}
					macro = macros.Dequeue();
				}
				macro();
			}
		}

		private sealed class Topic : IExcelObserver
		{
			public readonly List<ExcelReference> Callers = new List<ExcelReference>();
			public volatile object Value = ExcelError.ExcelErrorNA;

			public void OnNext(object value)
			{
				Value = value;
				Changed();
			}

			public void OnError(Exception exception)
			{
				Value = ExcelError.ExcelErrorValue;
				Changed();
			}

			public void OnCompleted()
			{
			}

			private void Changed()
			{
				ExcelReference[] callers;
				lock (topics)
				{
					callers = Callers.ToArray();
				}
				ValueChanged?.Invoke(callers);
			}
		}

		/// <summary>
		/// A function name with its parameters; an array of parameters counts by its items.
		/// </summary>
		private sealed class TopicKey
		{
			private readonly string name;
			private readonly object[] items;

			public TopicKey(string name, object parameters)
			{
				this.name = name;
				items = parameters is Array array ? array.Cast<object>().ToArray() : new[] { parameters };
			}

			public override bool Equals(object obj)
			{
				return obj is TopicKey other && other.name == name && other.items.SequenceEqual(items);
			}

			public override int GetHashCode()
			{
				return items.Aggregate(name?.GetHashCode() ?? 0, (hash, item) => hash * 31 + (item?.GetHashCode() ?? 0));
			}
		}
	}
}
