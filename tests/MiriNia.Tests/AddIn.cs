// Shared set-up of the add-in's tests: the add-in started as Excel starts it, and the web API
// stand-in (stubs/WebApi) that its root_url setting points at.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Threading;
using System.Threading.Tasks;
using ExcelDna.Integration;
using Lantetix.Excel.Common.Business;
using Lantetix.Excel.Functions;
using Xunit;
using Excel = Microsoft.Office.Interop.Excel;

// The add-in keeps its state (token, caches, user settings) in static fields.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace MiriNia.Tests
{
	internal static class AddIn
	{
		static AddIn()
		{
			var excel = new Excel.Application();
			excel.Workbooks.Add();
			ExcelDnaUtil.Application = excel;
			new FunctionsAddin().InitializeTasks();
		}

		/// <summary>Runs the static constructor once.</summary>
		internal static void Start()
		{
		}

		/// <summary>A private method of the add-in, for the steps behind a WPF window.</summary>
		internal static object Call(Type type, object target, string method, params object[] args)
		{
			return type.GetMethod(method, BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.Static).Invoke(target, args);
		}

		/// <summary>What the login window does with the user's name and password.</summary>
		internal static bool SignIn(string user, string password)
		{
			return ((Lantetix.Excel.Common.Model.ResultValidation)Call(typeof(Authenticate), FunctionsAddin.myAuthenticate, "SetContent", user, password, "", false)).IsValid;
		}

		/// <summary>Recalculates a formula until its asynchronous result has arrived.</summary>
		internal static object Await(Func<object> formula)
		{
			object value = formula();
			for (int i = 0; i < 100 && Equals(value, ExcelError.ExcelErrorGettingData); i++)
			{
				Thread.Sleep(100);
				value = formula();
			}
			return value;
		}
	}

	[CollectionDefinition("web API")]
	public class WebApiCollection : ICollectionFixture<WebApi>
	{
	}

	/// <summary>
	/// Two stand-ins: the add-in's, on the port of its root_url setting, and a second one on the
	/// next port, whose tokens last 5 s. The user settings that the results depend on are set, and
	/// put back at the end.
	/// </summary>
	public sealed class WebApi : IDisposable
	{
		internal static readonly string Other = new UriBuilder(Constants.ROOT_URL) { Port = new Uri(Constants.ROOT_URL).Port + 1 }.Uri.ToString().TrimEnd('/');
		private readonly List<Process> servers = new List<Process>();
		private readonly Dictionary<string, string> saved = new Dictionary<string, string>();

		public WebApi()
		{
			try
			{
				string root = AppDomain.CurrentDomain.BaseDirectory;
				while (!File.Exists(Path.Combine(root, "Lantetix.sln")))
					root = Path.GetDirectoryName(root.TrimEnd('/', '\\'));
				Start(Path.Combine(root, "bin", "LantetixWebApi.exe"), new Uri(Constants.ROOT_URL).Port.ToString());
				Start(Path.Combine(root, "bin", "LantetixWebApi.exe"), new Uri(Other).Port + " 5");
				Set("FmDisplayError", "ERROR");
				Set("FmPeriodParameter", "HISTORICAL");
				Set("FmScaleactor", "");
				Set("FmCurrency", "");
				AddIn.Start();
				// The add-in saves the login it signs in with.
				foreach (string setting in new[] { "EfSettingsU", "EfSettingsP2" })
					saved[setting] = RegEfFull.GetSettingValue(setting);
				Assert.True(AddIn.SignIn("demo", "demo123"));
			}
			catch
			{
				Dispose();
				throw;
			}
		}

		private void Start(string exe, string arguments)
		{
			var server = new Process { StartInfo = new ProcessStartInfo("mono", "\"" + exe + "\" " + arguments) { UseShellExecute = false, RedirectStandardOutput = true } };
			var listening = new TaskCompletionSource<bool>();
			server.OutputDataReceived += (sender, e) => listening.TrySetResult(e.Data != null && e.Data.StartsWith("Lantetix web API stand-in on"));
			server.Start();
			servers.Add(server);
			server.BeginOutputReadLine();
			Assert.True(listening.Task.Wait(20000) && listening.Task.Result, "The web API stand-in did not start: mono LantetixWebApi.exe " + arguments);
		}

		internal void Set(string setting, string value)
		{
			if (!saved.ContainsKey(setting))
				saved[setting] = RegEfFull.GetSettingValue(setting);
			RegEfFull.SetSettingValue(setting, value);
		}

		public void Dispose()
		{
			foreach (Process server in servers)
			{
				if (!server.HasExited)
					server.Kill();
				server.WaitForExit(5000);
				server.Dispose();
			}
			foreach (var setting in saved)
				RegEfFull.SetSettingValue(setting.Key, setting.Value);
		}
	}
}
