// Stand-in for the Office shared types (office.dll, Microsoft.Office.Core): the command bars (menus
// and context menus) of the host, with only the members that the suite's code calls.
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace Microsoft.Office.Core
{
	public enum MsoControlType
	{
		msoControlButton = 1
	}

	/// <summary>
	/// The host's command bars, by 1-based position or by name; the stand-in host starts with none.
	/// </summary>
	public class CommandBars
	{
		private readonly List<CommandBar> items = new List<CommandBar>();

		public int Count
		{
			get { return items.Count; }
		}

		public CommandBar this[object Index]
		{
			get { return Collections.Item(items, Index, bar => bar.Name); }
		}

		public CommandBar Add(object Name = null)
		{
			CommandBar bar = new CommandBar(Convert.ToString(Name));
			items.Add(bar);
			return bar;
		}
	}

	public class CommandBar
	{
		internal CommandBar(string name)
		{
			Name = name;
		}

		internal string Name { get; }

		public CommandBarControls Controls { get; } = new CommandBarControls();
	}

	/// <summary>
	/// A bar's controls, by 1-based position or by caption.
	/// </summary>
	public class CommandBarControls
	{
		internal CommandBarControls()
		{
		}

		internal List<CommandBarControl> Items { get; } = new List<CommandBarControl>();

		public int Count
		{
			get { return Items.Count; }
		}

		public CommandBarControl this[object Index]
		{
			get { return Collections.Item(Items, Index, control => control.Caption); }
		}

		public CommandBarControl Add(object Type = null)
		{
			CommandBarControl control = new CommandBarControl(this);
			Items.Add(control);
			return control;
		}
	}

	public class CommandBarControl
	{
		private readonly CommandBarControls owner;

		internal CommandBarControl(CommandBarControls owner)
		{
			this.owner = owner;
		}

		public string Tag { get; set; } = string.Empty;

		public string Caption { get; set; } = string.Empty;

		/// <summary>
		/// Removes the control from its bar.
		/// </summary>
		public void Delete()
		{
			owner.Items.Remove(this);
		}
	}

	internal static class Collections
	{
		/// <summary>
		/// A COM collection's item: by 1-based position, or by name without regard to case.
		/// </summary>
		internal static T Item<T>(List<T> items, object index, Func<T, string> name) where T : class
		{
			T found = index is string text
				? items.Find(item => string.Equals(name(item), text, StringComparison.OrdinalIgnoreCase))
				: Convert.ToInt32(index) >= 1 && Convert.ToInt32(index) <= items.Count ? items[Convert.ToInt32(index) - 1] : null;
			if (found == null)
			{
				throw new COMException("Invalid index.", unchecked((int)0x8002000B));
			}
			return found;
		}
	}
}
