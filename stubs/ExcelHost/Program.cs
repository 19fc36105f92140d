// Stand-in for Excel with Excel-DNA loading the add-in 006_MiriNia (Excel cannot run here): reads the
// add-in's .dna, loads its ExternalLibrary in an AppDomain whose configuration file is the library's
// .config, keeps an in-memory workbook (stubs/Excel), registers the [ExcelFunction] and [ExcelCommand]
// methods, calls AutoOpen and the ribbon's onLoad, then takes commands, one per argument or per line of
// standard input:
//   A1 =INFGET("C1001","PRICE","2024")   enter a formula or a value (Sheet1!A1 too) and wait for its data
//   press <callback> [control id]         call a ribbon callback as a click on the .dna's control does
//   run <macro> [args...]                 run a macro by name
//   print <range> / select <range>        print the values shown (tab-separated rows) / select a range
//   wait <seconds>                        how long to wait for asynchronous results (20 s)
//   quit
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Threading;
using System.Xml.Linq;
using ExcelDna.Integration;
using ExcelDna.Integration.CustomUI;
using Microsoft.Office.Interop.Excel;

namespace ExcelHost
{
	internal static class Program
	{
		// Excel hands errors out as Int32 codes 0x800A0000 + 2000 + the C API's error number.
		private const int ErrorBase = unchecked((int)0x800A0000) + 2000;

		private static readonly Dictionary<string, MethodInfo> functions = new Dictionary<string, MethodInfo>(StringComparer.OrdinalIgnoreCase);
		private static readonly Dictionary<string, MethodInfo> macros = new Dictionary<string, MethodInfo>(StringComparer.OrdinalIgnoreCase);
		private static readonly ConcurrentQueue<ExcelReference> changed = new ConcurrentQueue<ExcelReference>();
		// The formulas entered by commands, by address, and those whose data did not come in time.
		private static readonly Dictionary<string, Range> entered = new Dictionary<string, Range>();
		private static readonly HashSet<string> late = new HashSet<string>();
		private static readonly Dictionary<string, Range> spills = new Dictionary<string, Range>();
		private static readonly HashSet<string> reported = new HashSet<string>();

		[ThreadStatic]
		private static int depth;

		private static Application excel;
		private static Type[] types;
		private static object ribbon;
		private static XElement customUI;
		private static double waitSeconds = 20;

		private static int Main(string[] args)
		{
			bool dnaGiven = args.Length > 0 && args[0].EndsWith(".dna", StringComparison.OrdinalIgnoreCase);
			string dna = Path.GetFullPath(dnaGiven ? args[0] : Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MiriNia.dna"));
			XElement library = XDocument.Load(dna).Root;
			string path = Path.Combine(Path.GetDirectoryName(dna), library.Element("ExternalLibrary").Attribute("Path").Value.Replace('\\', '/'));
			string[] commands = args.Skip(dnaGiven ? 1 : 0).ToArray();
			if (AppDomain.CurrentDomain.IsDefaultAppDomain())
			{
				// Excel-DNA runs the add-in in an AppDomain of its own whose configuration file is the library's.
				AppDomainSetup setup = new AppDomainSetup { ApplicationBase = Path.GetDirectoryName(path), ConfigurationFile = path + ".config" };
				AppDomain domain = AppDomain.CreateDomain(Path.GetFileNameWithoutExtension(path), null, setup);
				return domain.ExecuteAssembly(Assembly.GetExecutingAssembly().Location, new[] { dna }.Concat(commands).ToArray());
			}
			customUI = library.Element("CustomUI")?.Elements().FirstOrDefault();

			excel = new Application();
			excel.Workbooks.Add();
			excel.Evaluator = Evaluate;
			excel.MacroRunner = RunMacro;
			ExcelDnaUtil.Application = excel;
			ExcelAsyncUtil.ValueChanged += callers => Array.ForEach(callers, changed.Enqueue);

			Assembly addIn = Assembly.LoadFrom(path);
			try
			{
				types = addIn.GetTypes();
			}
			catch (ReflectionTypeLoadException e)
			{
				types = e.Types.Where(type => type != null).ToArray();
				Console.WriteLine("add-in: " + e.Types.Count(type => type == null) + " types: " + Message(e.LoaderExceptions.First()));
			}
			Register();
			List<IExcelAddIn> addIns = new List<IExcelAddIn>();
			foreach (Type type in types.Where(type => type.IsPublic && !type.IsAbstract && Derives(type, typeof(IExcelAddIn))))
			{
				Try("AutoOpen", () =>
				{
					IExcelAddIn instance = (IExcelAddIn)Activator.CreateInstance(type);
					addIns.Add(instance);
					instance.AutoOpen();
				});
			}
			Try("ribbon", LoadRibbon);

			IEnumerable<string> lines = commands.Length > 0 ? commands : ReadLines();
			foreach (string line in lines)
			{
				if (!Execute(line.Trim()))
				{
					break;
				}
			}
			addIns.ForEach(instance => Try("AutoClose", instance.AutoClose));
			// The add-in's threads are not all background threads: the host ends the process as Excel does.
			Environment.Exit(0);
			return 0;
		}

		private static IEnumerable<string> ReadLines()
		{
			for (string line = Console.ReadLine(); line != null; line = Console.ReadLine())
			{
				yield return line;
			}
		}

		/// <summary>
		/// Excel-DNA's registration: the public static methods of the add-in's public types marked
		/// [ExcelFunction] (by its Name, else the method's) and [ExcelCommand].
		/// </summary>
		private static void Register()
		{
			foreach (Type type in types.Where(type => type.IsPublic))
			{
				try
				{
					foreach (MethodInfo method in type.GetMethods(BindingFlags.Public | BindingFlags.Static))
					{
						ExcelFunctionAttribute function = method.GetCustomAttribute<ExcelFunctionAttribute>();
						if (function != null)
						{
							functions[function.Name ?? method.Name] = method;
						}
						if (method.GetCustomAttribute<ExcelCommandAttribute>() != null)
						{
							macros[method.Name] = method;
						}
					}
				}
				catch (Exception e)
				{
					Console.WriteLine("register: " + type.FullName + ": " + Message(e));
				}
			}
			Console.WriteLine("add-in: " + functions.Count + " functions (" + string.Join(", ", functions.Keys) + "), " + macros.Count + " macros");
		}

		private static void LoadRibbon()
		{
			Type type = types.FirstOrDefault(t => !t.IsAbstract && Derives(t, typeof(ExcelRibbon)));
			if (type == null)
			{
				if (customUI != null)
				{
					throw new TypeLoadException("no ExcelRibbon among the types that load");
				}
				return;
			}
			ribbon = Activator.CreateInstance(type);
			string onLoad = customUI?.Attribute("onLoad")?.Value;
			if (onLoad != null)
			{
				Invoke(type.GetMethod(onLoad), ribbon, new object[] { new RibbonUI() });
			}
		}

		/// <summary>
		/// Whether the type derives from the class or has the interface, read from the metadata: a type
		/// whose fields are WPF types cannot load under Mono, and fails a test of IsAssignableFrom.
		/// </summary>
		private static bool Derives(Type type, Type wanted)
		{
			for (; type != null; type = type.BaseType)
			{
				if (type == wanted || type.GetInterfaces().Contains(wanted))
				{
					return true;
				}
			}
			return false;
		}

		private static bool Execute(string line)
		{
			int space = line.IndexOf(' ');
			string verb = space < 0 ? line : line.Substring(0, space);
			string rest = space < 0 ? string.Empty : line.Substring(space + 1).Trim();
			try
			{
				switch (verb.ToLowerInvariant())
				{
					case "":
						return true;
					case "quit":
						return false;
					case "wait":
						waitSeconds = double.Parse(rest, CultureInfo.InvariantCulture);
						return true;
					case "print":
						Print(excel.Range[rest]);
						return true;
					case "select":
						excel.Range[rest].Select();
						return true;
					case "press":
						string[] words = rest.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
						Press(words[0], words.Length > 1 ? words[1] : null);
						break;
					case "run":
						int end = rest.IndexOf(' ');
						Formula arguments = new Formula(end < 0 ? string.Empty : rest.Substring(end), (Worksheet)excel.ActiveSheet);
						object result = excel.Run(end < 0 ? rest : rest.Substring(0, end), arguments.Terms().Select(Dereference).ToArray());
						if (result != null)
						{
							Console.WriteLine(rest.Split(' ')[0] + ": " + result);
						}
						break;
					default:
						Range cell = excel.Range[verb];
						cell.Formula = rest;
						if (rest.StartsWith("="))
						{
							entered[cell.get_Address(External: true)] = cell;
							late.Remove(cell.get_Address(External: true));
						}
						break;
				}
			}
			catch (Exception e)
			{
				Console.WriteLine(verb + ": " + Message(e));
			}
			Settle();
			return true;
		}

		/// <summary>
		/// Calculates again, as Excel does for its real-time topics, the cells whose topic got a value,
		/// and runs the macros queued meanwhile, until no entered formula waits for data or the wait is over
		/// (a formula still waiting then is not waited for again).
		/// </summary>
		private static void Settle()
		{
			DateTime end = DateTime.Now.AddSeconds(waitSeconds);
			while (true)
			{
				HashSet<ExcelReference> cells = new HashSet<ExcelReference>();
				while (changed.TryDequeue(out ExcelReference reference))
				{
					cells.Add(reference);
				}
				foreach (ExcelReference reference in cells)
				{
					Try("calculate", () => ToRange(reference).Calculate());
				}
				Try("macro", ExcelAsyncUtil.RunQueuedMacros);
				// A macro that enters formulas with calculation set to manual (an array formula's resize)
				// leaves them to the calculation that Excel runs when it is set back to automatic.
				foreach (Range empty in entered.Values.Where(cell => cell.HasFormula == true && cell.Value2 == null))
				{
					Try("calculate", empty.Calculate);
				}
				string[] waiting = entered.Where(pair => !late.Contains(pair.Key) && pair.Value.HasFormula == true && IsPending((object)pair.Value.Value2))
					.Select(pair => pair.Key).ToArray();
				if (waiting.Length == 0)
				{
					return;
				}
				if (DateTime.Now > end)
				{
					Console.WriteLine(string.Join(", ", waiting) + ": still waiting for data after " + waitSeconds + " s");
					late.UnionWith(waiting);
					return;
				}
				Thread.Sleep(50);
			}
		}

		/// <summary>
		/// What the add-in shows while its data is on the way: #GETTING_DATA, or its own texts for it
		/// (#N/A is an answer, no data, and also what a resized array shows past its end).
		/// </summary>
		private static bool IsPending(object value)
		{
			return value is int error && error == ErrorBase + (int)ExcelError.ExcelErrorGettingData
				|| value is string text && (text.StartsWith("#GETTINGDATA") || text.StartsWith("#SENDING_DATA"));
		}

		private static void Print(Range range)
		{
			for (int row = 1; row <= range.Rows.Count; row++)
			{
				Console.WriteLine(string.Join("\t", Enumerable.Range(1, range.Columns.Count).Select(column => ((Range)range[row, column]).Text)));
			}
		}

		/// <summary>
		/// A click on a ribbon control: the callback gets the control whose attribute names it (or the
		/// given id); a toggle button's onAction gets the state that the click makes. A get... callback's
		/// answer is printed.
		/// </summary>
		private static void Press(string callback, string id)
		{
			if (ribbon == null)
			{
				throw new InvalidOperationException("no ribbon: it did not load");
			}
			XElement control = customUI?.Descendants().FirstOrDefault(element => id != null
				? element.Attribute("id")?.Value == id
				: element.Attributes().Any(attribute => attribute.Name != "id" && attribute.Value == callback));
			Control target = new Control { Id = id ?? control?.Attribute("id")?.Value };
			MethodInfo method = ribbon.GetType().GetMethod(callback);
			if (method == null)
			{
				throw new MissingMethodException("the ribbon has no callback " + callback);
			}
			object[] arguments = method.GetParameters().Select((parameter, i) => i == 0 ? target
				: parameter.Name == "pressed" ? (object)!Pressed(control, target)
				: parameter.HasDefaultValue ? parameter.DefaultValue : Default(parameter.ParameterType)).ToArray();
			object result = Invoke(method, ribbon, arguments);
			if (method.ReturnType != typeof(void))
			{
				Console.WriteLine(callback + ": " + result);
			}
		}

		private static bool Pressed(XElement control, Control target)
		{
			string getPressed = control?.Attribute("getPressed")?.Value;
			return getPressed != null && (bool)Invoke(ribbon.GetType().GetMethod(getPressed), ribbon, new object[] { target });
		}

		/// <summary>
		/// Application.Run: a registered macro, or else a public static method of the add-in, by its
		/// name without the book's ("'MiriNia.xll'!GetNewCsv").
		/// </summary>
		private static object RunMacro(string name, object[] arguments)
		{
			string bare = name.Substring(name.LastIndexOf('!') + 1).Trim('\'');
			if (!macros.TryGetValue(bare, out MethodInfo method))
			{
				method = types.Where(type => type.IsPublic).Select(type => Method(type, bare)).FirstOrDefault(found => found != null);
			}
			if (method == null)
			{
				throw new COMException("Cannot run the macro '" + name + "'. The macro may not be available in this workbook or all macros may be disabled.",
					unchecked((int)0x800A03EC));
			}
			ParameterInfo[] parameters = method.GetParameters();
			return Invoke(method, null, parameters.Select((parameter, i) => Argument(i < arguments.Length ? arguments[i] : ExcelMissing.Value, parameter)).ToArray());
		}

		private static MethodInfo Method(Type type, string name)
		{
			try
			{
				return type.GetMethod(name, BindingFlags.Public | BindingFlags.Static | BindingFlags.IgnoreCase);
			}
			catch (Exception)
			{
				// A type that cannot load under Mono, or a name with overloads, holds no macro.
				return null;
			}
		}

		/// <summary>
		/// Application.Evaluator: a formula of registered functions, text, numbers, TRUE/FALSE and
		/// references. While a cell's formula is calculated, XlCall.Caller is that cell (or its array
		/// formula's cells) and an array result from one cell spills over the cells beside it.
		/// </summary>
		private static object Evaluate(string text)
		{
			Range caller = (object)excel.Caller as Range;
			ExcelReference previous = XlCall.Caller;
			if (depth == 0 && caller != null)
			{
				XlCall.Caller = Reference(caller);
			}
			depth++;
			try
			{
				Formula formula = new Formula(text.Trim().TrimStart('='), caller?.Worksheet ?? (Worksheet)excel.ActiveSheet);
				object result = ToExcel(formula.Whole());
				if (depth == 1 && caller != null && caller.Count == 1)
				{
					Spill(caller, result as object[,]);
				}
				return result;
			}
			catch (COMException)
			{
				return ErrorBase + (int)ExcelError.ExcelErrorName;
			}
			catch (Exception)
			{
				return ErrorBase + (int)ExcelError.ExcelErrorValue;
			}
			finally
			{
				depth--;
				XlCall.Caller = previous;
			}
		}

		/// <summary>
		/// Lays an array's items past its first over the cells right of and below the formula's cell
		/// that hold no formula, and empties what the formula spilled before.
		/// </summary>
		private static void Spill(Range cell, object[,] array)
		{
			string key = cell.get_Address(External: true);
			if (spills.TryGetValue(key, out Range old))
			{
				foreach (Range item in old.Cells.Cast<Range>().Skip(1).Where(item => item.HasFormula == false))
				{
					item.ClearContents();
				}
				spills.Remove(key);
			}
			if (array == null || array.Length < 2)
			{
				return;
			}
			Range area = cell.get_Resize(array.GetLength(0), array.GetLength(1));
			for (int row = 0; row < array.GetLength(0); row++)
			{
				for (int column = 0; column < array.GetLength(1); column++)
				{
					Range item = (Range)area[row + 1, column + 1];
					if ((row > 0 || column > 0) && item.HasFormula == false)
					{
						object value = array[row, column];
						// A text is kept as text, an error as the error.
						item.Value2 = value is string s ? "'" + s : value is int error ? new ErrorWrapper(error) : value;
					}
				}
			}
			spills[key] = area;
		}

		/// <summary>
		/// A function's answer as the in-memory Excel keeps it: an error as its Int32 code, any other
		/// number as a double, a reference as its Range, an empty value as nothing.
		/// </summary>
		private static object ToExcel(object value)
		{
			switch (value)
			{
				case ExcelError error:
					return ErrorBase + (int)error;
				case IConvertible number when number.GetTypeCode() >= TypeCode.SByte && number.GetTypeCode() <= TypeCode.Decimal:
					return number.ToDouble(CultureInfo.InvariantCulture);
				case ExcelReference reference:
					return ToRange(reference);
				case ExcelEmpty _:
				case ExcelMissing _:
					return null;
				case Array array when array.Rank == 2:
					object[,] result = new object[array.GetLength(0), array.GetLength(1)];
					for (int row = 0; row < result.GetLength(0); row++)
					{
						for (int column = 0; column < result.GetLength(1); column++)
						{
							result[row, column] = ToExcel(array.GetValue(row + array.GetLowerBound(0), column + array.GetLowerBound(1)));
						}
					}
					return result;
			}
			return value;
		}

		/// <summary>
		/// Calls a worksheet function as Excel-DNA does: an argument that cannot take the parameter's
		/// type gives #VALUE!, and so does a function that throws (its message printed once).
		/// </summary>
		private static object Call(string name, List<object> arguments)
		{
			if (!functions.TryGetValue(name, out MethodInfo method))
			{
				return ExcelError.ExcelErrorName;
			}
			ParameterInfo[] parameters = method.GetParameters();
			if (arguments.Count > parameters.Length)
			{
				return ExcelError.ExcelErrorValue;
			}
			object[] values;
			try
			{
				values = parameters.Select((parameter, i) => Argument(i < arguments.Count ? arguments[i] : ExcelMissing.Value, parameter)).ToArray();
			}
			catch (Exception)
			{
				return ExcelError.ExcelErrorValue;
			}
			// An error given for an argument of a type other than object is the answer, as Excel gives it.
			object error = values.Where((value, i) => value is ExcelError && parameters[i].ParameterType != typeof(object)).FirstOrDefault();
			if (error != null)
			{
				return error;
			}
			try
			{
				return Invoke(method, null, values);
			}
			catch (Exception e)
			{
				string message = name + ": " + Message(e);
				if (reported.Add(message))
				{
					Console.WriteLine(message);
				}
				return ExcelError.ExcelErrorValue;
			}
		}

		/// <summary>
		/// An argument as the parameter takes it: an ExcelReference where the parameter allows a
		/// reference, else the cells' values (an object[,] for more than one cell); a missing or empty
		/// one is ExcelMissing or ExcelEmpty for an object, else "" or the type's default; an error stays
		/// the ExcelError.
		/// </summary>
		private static object Argument(object value, ParameterInfo parameter)
		{
			Type type = parameter.ParameterType;
			if (value is Range range && type == typeof(object) && parameter.GetCustomAttribute<ExcelArgumentAttribute>()?.AllowReference == true)
			{
				return Reference(range);
			}
			value = Dereference(value);
			if (type == typeof(object) || type.IsInstanceOfType(value))
			{
				return value;
			}
			if (value is object[,] array)
			{
				value = array[0, 0];
			}
			if (value is ExcelMissing || value is ExcelEmpty)
			{
				return type == typeof(string) ? string.Empty : Default(type);
			}
			if (value is ExcelError)
			{
				return value;
			}
			if (type == typeof(string))
			{
				return value is bool flag ? (flag ? "TRUE" : "FALSE") : Convert.ToString(value, CultureInfo.InvariantCulture);
			}
			if (type == typeof(bool) && value is string text)
			{
				return bool.Parse(text);
			}
			return Convert.ChangeType(value, Nullable.GetUnderlyingType(type) ?? type, CultureInfo.InvariantCulture);
		}

		/// <summary>
		/// A reference's values: one cell's (an Excel error as ExcelError, an empty cell as ExcelEmpty),
		/// or an object[rows, columns] of them.
		/// </summary>
		private static object Dereference(object value)
		{
			if (value is ExcelReference reference)
			{
				value = ToRange(reference);
			}
			if (!(value is Range range))
			{
				return value;
			}
			Func<object, object> item = cell => cell == null ? ExcelEmpty.Value : cell is int error ? (object)(ExcelError)(error - ErrorBase) : cell;
			object values = range.Value2;
			if (!(values is object[,] cells))
			{
				return item(values);
			}
			object[,] result = new object[cells.GetLength(0), cells.GetLength(1)];
			for (int row = 0; row < result.GetLength(0); row++)
			{
				for (int column = 0; column < result.GetLength(1); column++)
				{
					result[row, column] = item(cells[row + 1, column + 1]);
				}
			}
			return result;
		}

		private static ExcelReference Reference(Range range)
		{
			string sheet = "[" + ((Workbook)range.Worksheet.Parent).Name + "]" + range.Worksheet.Name;
			IntPtr sheetId = ((ExcelReference)XlCall.Excel(XlCall.xlSheetId, sheet)).SheetId;
			return new ExcelReference(range.Row - 1, range.Row + range.Rows.Count - 2, range.Column - 1, range.Column + range.Columns.Count - 2, sheetId);
		}

		private static Range ToRange(ExcelReference reference)
		{
			return excel.Range[(string)XlCall.Excel(XlCall.xlfReftext, reference, true)];
		}

		private static object Invoke(MethodInfo method, object target, object[] arguments)
		{
			try
			{
				return method.Invoke(target, arguments);
			}
			catch (TargetInvocationException e)
			{
				throw e.InnerException;
			}
		}

		private static object Default(Type type)
		{
			return type.IsValueType ? Activator.CreateInstance(type) : null;
		}

		private static void Try(string what, Action action)
		{
			try
			{
				action();
			}
			catch (Exception e)
			{
				Console.WriteLine(what + ": " + Message(e));
			}
		}

		/// <summary>
		/// The innermost exception's message, on one line; a type or an assembly that failed to load
		/// (WPF's, or one whose fields are WPF types) is told as such.
		/// </summary>
		private static string Message(Exception e)
		{
			while (e.InnerException != null)
			{
				e = e.InnerException;
			}
			bool load = e is TypeLoadException || e is BadImageFormatException || e is FileNotFoundException && e.Message.StartsWith("Could not load");
			return (load ? "cannot load under Mono: " : string.Empty) + e.GetType().Name + ": " + e.Message.Replace(Environment.NewLine, " ").Replace('\n', ' ');
		}

		private sealed class Control : IRibbonControl
		{
			public string Id { get; set; }
		}

		private sealed class RibbonUI : IRibbonUI
		{
		}

		/// <summary>
		/// Reads a formula's terms: "text", numbers, TRUE/FALSE, references (A1, A1:B2, Sheet1!A1,
		/// 'My sheet'!A1), and calls of registered functions with their arguments, an empty one missing.
		/// </summary>
		private sealed class Formula
		{
			private readonly string text;
			private readonly Worksheet sheet;
			private int at;

			public Formula(string text, Worksheet sheet)
			{
				this.text = text;
				this.sheet = sheet;
			}

			/// <summary>
			/// The value of the whole text, which must be one term.
			/// </summary>
			public object Whole()
			{
				object value = Term();
				Skip();
				if (at < text.Length)
				{
					throw new FormatException("The host reads no operator: " + text);
				}
				return value;
			}

			/// <summary>
			/// Terms apart by spaces or commas, as the run command takes its arguments.
			/// </summary>
			public List<object> Terms()
			{
				List<object> values = new List<object>();
				for (Skip(); at < text.Length; Skip())
				{
					if (text[at] == ')')
					{
						throw new FormatException("The host cannot read " + text);
					}
					values.Add(Term());
					Skip();
					if (at < text.Length && text[at] == ',')
					{
						at++;
					}
				}
				return values;
			}

			private void Skip()
			{
				while (at < text.Length && char.IsWhiteSpace(text[at]))
				{
					at++;
				}
			}

			private object Term()
			{
				Skip();
				if (at >= text.Length || text[at] == ',' || text[at] == ')')
				{
					return ExcelMissing.Value;
				}
				if (text[at] == '"')
				{
					return Quoted('"');
				}
				bool negative = text[at] == '-';
				at += negative ? 1 : 0;
				string token = Token();
				Skip();
				if (at < text.Length && text[at] == '(' && !negative)
				{
					return Call(token, Arguments());
				}
				if (double.TryParse(token, NumberStyles.Float, CultureInfo.InvariantCulture, out double number))
				{
					return negative ? -number : number;
				}
				if (!negative && (token.Equals("TRUE", StringComparison.OrdinalIgnoreCase) || token.Equals("FALSE", StringComparison.OrdinalIgnoreCase)))
				{
					return token.Equals("TRUE", StringComparison.OrdinalIgnoreCase);
				}
				if (negative || token.Length == 0)
				{
					throw new FormatException("The host cannot read " + text.Substring(at));
				}
				return sheet.Range[token];
			}

			private List<object> Arguments()
			{
				List<object> arguments = new List<object>();
				at++;
				Skip();
				if (at < text.Length && text[at] == ')')
				{
					at++;
					return arguments;
				}
				while (true)
				{
					arguments.Add(Term());
					Skip();
					char next = at < text.Length ? text[at++] : '\0';
					if (next == ')')
					{
						return arguments;
					}
					if (next != ',')
					{
						throw new FormatException("The host cannot read " + text);
					}
				}
			}

			private string Quoted(char quote)
			{
				string value = string.Empty;
				for (at++; at < text.Length; at++)
				{
					if (text[at] == quote)
					{
						if (at + 1 >= text.Length || text[at + 1] != quote)
						{
							at++;
							return value;
						}
						at++;
					}
					value += text[at];
				}
				throw new FormatException("A quote is not closed: " + text);
			}

			private string Token()
			{
				string token = at < text.Length && text[at] == '\'' ? "'" + Quoted('\'').Replace("'", "''") + "'" : string.Empty;
				while (at < text.Length && (char.IsLetterOrDigit(text[at]) || "_.$!:[]".IndexOf(text[at]) >= 0))
				{
					token += text[at++];
				}
				return token;
			}
		}
	}
}
