// Stand-in for Microsoft Excel's interop types (Microsoft.Office.Interop.Excel): the cell formats of
// the in-memory Excel (Font, Interior, Borders) with the members that the suite's code calls.
using System;
using System.Collections.Generic;
using System.Linq;

namespace Microsoft.Office.Interop.Excel
{
	/// <summary>
	/// A font: of a range's cells (null where they differ) or of a form control.
	/// </summary>
	public class Font
	{
		private readonly Func<string, object> read;
		private readonly Action<string, object> write;

		internal Font(Func<string, object> read, Action<string, object> write)
		{
			this.read = read;
			this.write = write;
		}

		public dynamic Name
		{
			get { return read("Name"); }
			set { write("Name", Convert.ToString((object)value)); }
		}

		public dynamic Size
		{
			get { return read("Size"); }
			set { write("Size", Convert.ToDouble((object)value)); }
		}

		public dynamic Bold
		{
			get { return read("Bold"); }
			set { write("Bold", Convert.ToBoolean((object)value)); }
		}

		public dynamic Italic
		{
			get { return read("Italic"); }
			set { write("Italic", Convert.ToBoolean((object)value)); }
		}

		public dynamic Color
		{
			get { return read("Color"); }
			set { Formats.SetColor(write, (object)value, false); }
		}

		public dynamic ColorIndex
		{
			get { return read("ColorIndex"); }
			set { Formats.SetColorIndex(write, (object)value, false); }
		}
	}

	/// <summary>
	/// The fill of a range's cells.
	/// </summary>
	public class Interior
	{
		private readonly Func<string, object> read;
		private readonly Action<string, object> write;

		internal Interior(Func<string, object> read, Action<string, object> write)
		{
			this.read = read;
			this.write = write;
		}

		public dynamic Color
		{
			get { return read("Color"); }
			set { Formats.SetColor(write, (object)value, true); }
		}

		public dynamic ColorIndex
		{
			get { return read("ColorIndex"); }
			set { Formats.SetColorIndex(write, (object)value, true); }
		}
	}

	/// <summary>
	/// The borders of a range's cells: [edge] is the line along that edge of the range; LineStyle sets
	/// every cell's four edges.
	/// </summary>
	public class Borders
	{
		private static readonly XlBordersIndex[] Edges =
			{ XlBordersIndex.xlEdgeLeft, XlBordersIndex.xlEdgeTop, XlBordersIndex.xlEdgeBottom, XlBordersIndex.xlEdgeRight };

		private readonly Range range;

		internal Borders(Range range)
		{
			this.range = range;
		}

		public Border this[XlBordersIndex Index]
		{
			get
			{
				Range edge = range.Edge(Index);
				string prefix = "Border" + (int)Index + ".";
				return new Border(key => edge.GetFormat(prefix + key), (key, value) => edge.SetFormat(prefix + key, value));
			}
		}

		public dynamic LineStyle
		{
			get
			{
				object[] styles = Edges.Select(edge => range.GetFormat("Border" + (int)edge + ".LineStyle")).Distinct().ToArray();
				return styles.Length == 1 ? styles[0] : null;
			}
			set
			{
				foreach (XlBordersIndex edge in Edges)
				{
					range.SetFormat("Border" + (int)edge + ".LineStyle", Convert.ToInt32((object)value));
				}
			}
		}
	}

	public class Border
	{
		private readonly Func<string, object> read;
		private readonly Action<string, object> write;

		internal Border(Func<string, object> read, Action<string, object> write)
		{
			this.read = read;
			this.write = write;
		}

		public dynamic LineStyle
		{
			get { return read("LineStyle"); }
			set { write("LineStyle", Convert.ToInt32((object)value)); }
		}

		public dynamic Weight
		{
			get { return read("Weight"); }
			set { write("Weight", Convert.ToInt32((object)value)); }
		}

		public dynamic Color
		{
			get { return read("Color"); }
			set { write("Color", Convert.ToDouble((object)value)); }
		}
	}

	/// <summary>
	/// Format keys and defaults, and Excel's colours: Color is 0xBBGGRR; ColorIndex is a place in the
	/// default 56-colour palette, -4142 for no fill and -4105 for the automatic font colour.
	/// </summary>
	internal static class Formats
	{
		private const int NoFill = (int)XlColorIndex.xlColorIndexNone;
		private const int Automatic = (int)XlColorIndex.xlColorIndexAutomatic;
		private const double White = 0xFFFFFF;

		private static readonly Dictionary<string, object> Defaults = new Dictionary<string, object>
		{
			{ "Font.Name", "Calibri" }, { "Font.Size", 11.0 }, { "Font.Bold", false }, { "Font.Italic", false },
			{ "Font.Color", 0.0 }, { "Font.ColorIndex", Automatic },
			{ "Interior.Color", White }, { "Interior.ColorIndex", NoFill },
			{ "Border.LineStyle", (int)Constants.xlNone }, { "Border.Weight", 2 }, { "Border.Color", 0.0 },
			{ "NumberFormat", "General" }, { "HorizontalAlignment", 1 }, { "VerticalAlignment", -4107 }, { "WrapText", false }
		};

		// The default palette, as 0xRRGGBB.
		private static readonly int[] Palette =
		{
			0x000000, 0xFFFFFF, 0xFF0000, 0x00FF00, 0x0000FF, 0xFFFF00, 0xFF00FF, 0x00FFFF,
			0x800000, 0x008000, 0x000080, 0x808000, 0x800080, 0x008080, 0xC0C0C0, 0x808080,
			0x9999FF, 0x993366, 0xFFFFCC, 0xCCFFFF, 0x660066, 0xFF8080, 0x0066CC, 0xCCCCFF,
			0x000080, 0xFF00FF, 0xFFFF00, 0x00FFFF, 0x800080, 0x800000, 0x008080, 0x0000FF,
			0x00CCFF, 0xCCFFFF, 0xCCFFCC, 0xFFFF99, 0x99CCFF, 0xFF99CC, 0xCC99FF, 0xFFCC99,
			0x3366FF, 0x33CCCC, 0x99CC00, 0xFFCC00, 0xFF9900, 0xFF6600, 0x666699, 0x969696,
			0x003366, 0x339966, 0x003300, 0x333300, 0x993300, 0x993366, 0x333399, 0x333333
		};

		/// <summary>
		/// A cell's format by key ("Font.Bold", "Interior.Color", "Border8.LineStyle", "NumberFormat"...).
		/// </summary>
		internal static object Of(Cell cell, string key)
		{
			if (cell?.Format != null && cell.Format.TryGetValue(key, out object value))
			{
				return value;
			}
			return Defaults[key.StartsWith("Border") ? "Border" + key.Substring(key.IndexOf('.')) : key];
		}

		internal static object Default(string key)
		{
			return Defaults[key];
		}

		/// <summary>
		/// Sets a colour and the palette place nearest to it; a fill set to -4142 (xlNone) is no fill.
		/// </summary>
		internal static void SetColor(Action<string, object> write, object color, bool fill)
		{
			double value = Convert.ToDouble(color);
			if (fill && value == NoFill)
			{
				SetColorIndex(write, NoFill, true);
				return;
			}
			if (value < 0 || value > White)
			{
				throw Xl.Error();
			}
			write("Color", value);
			write("ColorIndex", Nearest((int)value) + 1);
		}

		/// <summary>
		/// Sets a palette place (1 to 56) and its colour; -4142, -4105 and 0 give no fill or the automatic
		/// (black) font colour. Anything else is refused, as Excel refuses it.
		/// </summary>
		internal static void SetColorIndex(Action<string, object> write, object index, bool fill)
		{
			int place = Convert.ToInt32(index);
			if (place == NoFill || place == Automatic || place == 0)
			{
				write("Color", fill ? White : 0.0);
				write("ColorIndex", fill ? NoFill : Automatic);
				return;
			}
			if (place < 1 || place > Palette.Length)
			{
				throw Xl.Error();
			}
			write("Color", (double)ToBgr(Palette[place - 1]));
			write("ColorIndex", place);
		}

		private static int ToBgr(int rgb)
		{
			return (rgb >> 16) | (rgb & 0xFF00) | ((rgb & 0xFF) << 16);
		}

		private static int Nearest(int bgr)
		{
			int best = 0;
			long bestDistance = long.MaxValue;
			for (int i = 0; i < Palette.Length; i++)
			{
				int other = ToBgr(Palette[i]);
				long distance = 0;
				for (int shift = 0; shift < 24; shift += 8)
				{
					long d = ((bgr >> shift) & 0xFF) - ((other >> shift) & 0xFF);
					distance += d * d;
				}
				if (distance < bestDistance)
				{
					best = i;
					bestDistance = distance;
				}
			}
			return best;
		}
	}
}
