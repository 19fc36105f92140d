/*
 * Connects the Excel-DNA ribbon buttons to the add-in's function panels, pickers, audit viewer and
 * command wizards, and keeps the shared state they rely on in static fields. Most panel actions
 * first restore any earlier highlight, capture the active cell into myActiveCell and save its
 * interior colour before painting it with COLOR_SELECTED. To edit an existing formula,
 * ExtractInfGet and ParseFormula turn it into numbered parameters that the panel loads. One custom
 * task pane is shared by all panels: the Show*Panel methods reuse it when it belongs to the active
 * workbook and its child is the right panel type, otherwise ShowTaskPanel replaces it. Hiding the
 * pane runs CloseTaskPane, which restores the saved colour and resets the panel.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Interop;
using System.Windows.Threading;
using ExcelDna.Integration;
using ExcelDna.Integration.CustomUI;
using Lantetix.Excel.Common.Business;
using Lantetix.Excel.Common.Utils;
using Lantetix.Excel.Common.View;
using Lantetix.Excel.Common.View.Notification;
using Lantetix.Excel.Functions;
using Lantetix.Excel.Functions.Model.UserLists;
using Lantetix.Excel.Functions.Utils;
using Lantetix.Excel.Functions.View;
using MiriNia.View;
using Irony.Parsing;
using log4net;
using Microsoft.Office.Interop.Excel;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using XLParser;
using static Lantetix.Excel.Functions.Constants;

namespace MiriNia
{
	[ComVisible(true)]
	public class Ribbon : ExcelRibbon
	{
		/// <summary>
		/// The logger is named after the declaring type, found by reflection at class load.
		/// </summary>
		private static readonly ILog log = LogManager.GetLogger(MethodInfo.GetCurrentMethod().DeclaringType);

		/// <summary>
		/// The single task pane shared by every panel; ShowTaskPanel deletes and recreates it, and
		/// ClearTaskPane sets it to null.
		/// </summary>
		public static CustomTaskPane _TaskPane;

		/// <summary>
		/// At most one loading animation is tracked; ShowWaitingGif closes any previous one before
		/// showing a new one.
		/// </summary>
		private static LoadingAnimation _WaitingGif;

		public static readonly Color COLOR_SELECTED = Color.FromArgb(255, 240, 89);

		/// <summary>
		/// Interior Color of the highlighted cell, saved before painting so it can be written back
		/// later.
		/// </summary>
		private static object userColorCell;

		/// <summary>
		/// Interior ColorIndex saved with userColorCell; when it equals -4142 the restore paths
		/// write it back through ColorIndex instead of Color.
		/// </summary>
		private static int userColorIndex;

		/// <summary>
		/// The cell the current panel or audit works on, shared by all static helpers; set from
		/// FunctionsAddin.GetActiveCell and set to null when CloseTaskPane fails.
		/// </summary>
		private static Range myActiveCell;

		/// <summary>
		/// True only between HighliteCell and a restore, so BackTotheColor does not repaint a cell
		/// with stale saved values.
		/// </summary>
		private static bool hasColorChanged;

		/// <summary>
		/// Read by getDisplayErrors for the toggle state and flipped by setDisplayErrors.
		/// </summary>
		public static bool displayNA = MiriNia.Model.Error.IsDefaultNAValue();

		/// <summary>
		/// Callback a panel sets to receive the address of the next selected cell; cleared whenever
		/// the pane is hidden or closed.
		/// </summary>
		public static Action<string> GetCellAddress;

		/// <summary>
		/// Set by RecalculateWorkBook from the number of pending INFGET requests.
		/// </summary>
		public static bool recalculateInProgress = false;

		/// <summary>
		/// The ribbon object we can use to call invalidation
		/// </summary>
		public static IRibbonUI _ribbon;

		private static string ConnectionStatusMsg;

		public static DateTime lastUpdatedTime;

		/// <summary>
		/// The RTD panel last found or created by ShowRTDPanel.
		/// </summary>
		public static RTDPanel RTDview;

		/// <summary>
		/// Four int edges in left, top, right, bottom order, matching the layout GetWindowRect
		/// fills.
		/// </summary>
		public struct RECT_STRUCT
		{
			public int left;
			public int top;
			public int right;
			public int bottom;
		}

		[DllImport("user32.dll", SetLastError = true)]
		public static extern bool GetWindowRect(IntPtr hWnd, ref RECT_STRUCT rectangle);

		/// <summary>
		/// Used after a pane is shown or reused to bring its content window to the front.
		/// </summary>
		[DllImport("user32.dll", SetLastError = true)]
		private static extern bool SetForegroundWindow(IntPtr hWnd);

		/// <summary>
		/// Called when ribbon is loaded
		/// </summary>
		public void ribbonLoaded(IRibbonUI ribbon)
		{
			// Keeps the ribbon interface so other code can invalidate controls later.
			_ribbon = ribbon;
		}

		public static void UpdateLabels()
		{
		}

		/// <summary>
		/// Exposes the cell currently worked on to other classes; null before any panel action.
		/// </summary>
		public static Range OpenCell
		{
			get
			{
				return myActiveCell;
			}
		}

		/// <summary>
		/// Does nothing unless a panel registered GetCellAddress; if the pane is gone or hidden,
		/// the callback is dropped so later selections are ignored.
		/// </summary>
		internal static void SelectCell_Change(object sheet, Range cellTarget)
		{
			if (GetCellAddress == null)
			{
				return;
			}
			try
			{
				if (_TaskPane == null || !_TaskPane.Visible)
				{
					GetCellAddress = null;
					return;
				}
				string address = FunctionsAddin.RangeAddress(cellTarget);
				// The sheet name is added only when the selection is on another sheet than the
				// edited cell, e.g. a RangeAddress result of B2 on sheet Data becomes 'Data'!B2.
				if (myActiveCell.Worksheet.Name != cellTarget.Worksheet.Name)
				{
					address = "'" + cellTarget.Worksheet.Name + "'!" + address;
				}
				GetCellAddress(address);
			}
			catch (Exception)
			{
			}
		}

		/// <summary>
		/// Ribbon image callback: loads the named resource image and returns a new Bitmap copy of
		/// it.
		/// </summary>
		public Bitmap GetImage(IRibbonControl ribbonControl)
		{
			return new Bitmap(BitmapExtension.getResourcesImage("Functions_icon"));
		}

		public Bitmap ImgAddIn(IRibbonControl ribbonControl)
		{
			return new Bitmap(BitmapExtension.getResourcesImage("Addin_icon.png"));
		}

		/// <summary>
		/// forceNew skips the edit branch, so a fresh INFGET panel opens even when the cell already
		/// holds a formula.
		/// </summary>
		public void InsertFormula(IRibbonControl ribbonControl)
		{
			InfGetFunction(CacheItemCaller.INFGET, true);
		}

		/// <summary>
		/// Undoes the last HighliteCell, but only while hasColorChanged is set; failures are logged
		/// as warnings and the flag then stays set.
		/// </summary>
		internal static void BackTotheColor()
		{
			try
			{
				if (myActiveCell != null && hasColorChanged)
				{
					if (userColorIndex == -4142)
					{
						myActiveCell.Interior.ColorIndex = userColorIndex;
					}
					else
					{
						myActiveCell.Interior.Color = userColorCell;
					}
					// Cleared so a second call does not write the saved colour again.
					hasColorChanged = false;
				}
			}
			catch (Exception ex)
			{
				log.Warn("BackTotheColor", ex);
			}
		}

		public void InfGetWizard(IRibbonControl control1)
		{
			InfGetFunction(CacheItemCaller.INFGET);
		}

		/// <summary>
		/// Reopens the INFGET panel for the active cell's INFGET formula with newField true; the
		/// helpers it needs are instance methods, so it builds Ribbon objects to call them.
		/// </summary>
		public static void InfGetNewFieldEdit()
		{
			try
			{
				BackTotheColor();
				myActiveCell = FunctionsAddin.GetActiveCell();
				if (!myActiveCell.AllowEdit)
				{
					Notifier.ShowError("Functionality not allowed.\nThe cell [" + myActiveCell.get_AddressLocal() + "] is protected!");
				}
				else if (myActiveCell.HasFormula)
				{
					// Upper-casing makes the INFGET check case-insensitive; a null formula becomes
					// an empty string and matches nothing.
					string functionToEdit = myActiveCell.FormulaLocal != null ? myActiveCell.FormulaLocal.ToString().ToUpper() : "";
					if (functionToEdit.Contains("INFGET"))
					{
						new Ribbon().HighliteCell();
						List<string> parameters = global::MiriNia.View.ViewController.GetParameters(new Ribbon().ParseFormula());
						new Ribbon().ShowInfGetPanel(parameters, true);
					}
					else
					{
						log.Info("InfGetFunction : new Field -> formula doesn't contains INFGET function.");
					}
				}
				else
				{
					log.Info("InfGetFunction : new Field -> formula is missing.");
				}
			}
			catch (Exception ex)
			{
				log.Error("InfGetFunction", ex);
				Notifier.ShowError("An error occurred.\nPlease, check the log file!");
			}
		}

		/// <summary>
		/// Shows a message instead of the RTD panel when the manager is disabled or neither partner
		/// check passes; otherwise it creates the socket client if none exists before opening the
		/// panel.
		/// </summary>
		public void RTDWizard(IRibbonControl control1)
		{
			IfMessageBox ifMessageBox = new IfMessageBox();
			if (RegEfFull.DisableIDPManager())
			{
				ifMessageBox.ShowMessage("This feature will be available soon", System.Windows.MessageBoxButton.OK, "");
			}
			else if (!RegEfFull.isLantetixPartner() && !RegEfFull.isLantetixIPT())
			{
				ifMessageBox.ShowMessage("This feature is only available for Lantetix Terminal users.", System.Windows.MessageBoxButton.OK, "");
			}
			else
			{
				if (FunctionsAddin.socketClient == null && !RegEfFull.DisableIDPManager())
				{
					FunctionsAddin.socketClient = new SocketClient();
				}
				InfGetFunction(CacheItemCaller.RTD);
			}
		}

		public void InfGetHistWizard(IRibbonControl control1)
		{
			InfGetFunction(CacheItemCaller.INFGETHIST);
		}

		/// <summary>
		/// Sends the ShowFunctions command, loads the field map, then opens Excel's own function
		/// wizard on the active cell.
		/// </summary>
		public void AllFunctionWizard(IRibbonControl control1)
		{
			XmlCreator.CommandXml("ShowFunctions");
			FieldManager.LoadMap(false);
			myActiveCell = FunctionsAddin.GetActiveCell();
			myActiveCell.FunctionWizard();
		}

		public void UploadPortfolio(IRibbonControl control1)
		{
			XmlCreator.CreatePortfolioList("UploadPortfolio", "PF");
		}

		/// <summary>
		/// Shared entry for the INFGET, INFGETHIST and RTD buttons. It restores the old highlight,
		/// captures the active cell and rejects protected cells. A cell with a formula is edited
		/// (unless forceNew), while an empty or formula-less cell opens a blank panel (unless
		/// forceEdit). Any exception is logged and reported to the user.
		/// </summary>
		private void InfGetFunction(CacheItemCaller callerId, bool forceNew = false, bool forceEdit = false)
		{
			// The enum name serves both as the substring looked for in the formula and as the
			// function name ParseFormula extracts.
			string callerName = Enum.GetName(typeof(CacheItemCaller), callerId);
			try
			{
				BackTotheColor();
				myActiveCell = FunctionsAddin.GetActiveCell();
				Functions.newField = false;
				if (callerName.EqualsIgnoreCase("INFGET"))
				{
					FunctionsAddin.hasPreviousCellFormula(true);
				}
				if (!myActiveCell.AllowEdit)
				{
					Notifier.ShowError("Functionality not allowed.\nThe cell [" + myActiveCell.get_AddressLocal() + "] is protected!");
					return;
				}
				if (myActiveCell.HasFormula && !forceNew)
				{
					string functionToEdit = myActiveCell.FormulaLocal != null ? myActiveCell.FormulaLocal.ToString().ToUpper() : "";
					// Editing needs the caller name at index 0 or 1, e.g. "=INFGET(" has it at 1,
					// while "=SUM(INFGET(...))" has it at 5 and gets the error message; the NAME,
					// DETAILS and TABLE variants are excluded because they contain the INFGET text
					// too.
					if (functionToEdit.Contains(callerName) && functionToEdit.IndexOf(callerName) < 2 && !functionToEdit.Contains("INFGETNAME") && !functionToEdit.Contains("INFGETDETAILS") && !functionToEdit.Contains("INFGETTABLE"))
					{
						HighliteCell();
						List<string> parameters = MiriNia.View.ViewController.GetParameters(ParseFormula(callerName), callerId);
						// Checked before the generic case because "INFGET" is a substring of
						// "INFGETHIST"; an INFGETHIST formula opened from another button gets the
						// error message instead.
						if (functionToEdit.Contains("INFGETHIST"))
						{
							if (callerId == CacheItemCaller.INFGETHIST)
							{
								ShowInfGetHistPanel(parameters);
							}
							else
							{
								DisplayErrorEdit(functionToEdit, callerName);
							}
						}
						else if (functionToEdit.Contains("RTD"))
						{
							ShowRTDPanel(parameters);
						}
						else
						{
							ShowInfGetPanel(parameters, Functions.newField);
						}
					}
					else
					{
						DisplayErrorEdit(functionToEdit, callerName);
					}
				}
				else if (!forceEdit)
				{
					HighliteCell();
					if (callerId == CacheItemCaller.INFGETHIST)
					{
						ShowInfGetHistPanel();
					}
					else if (callerId == CacheItemCaller.RTD)
					{
						ShowRTDPanel();
					}
					else
					{
						ShowInfGetPanel();
					}
				}
			}
			catch (Exception ex)
			{
				log.Error("InfGetFunction", ex);
				Notifier.ShowError("An error occurred.\nPlease, check the log file!");
			}
		}

		/// <summary>
		/// Takes the function name from the text between the first character and the first '(',
		/// e.g. "=SUM(A1)" gives "a(n) SUM"; an empty formula or one without '(' keeps "this".
		/// </summary>
		private void DisplayErrorEdit(string formula, string functionToEdit)
		{
			IfMessageBox ifMessageBox = new IfMessageBox();
			string typeFunction = "this";
			if (formula.IsNotEmpty() && formula.Contains("("))
			{
				typeFunction = "a(n) " + formula.Substring(1, formula.IndexOf('(') - 1);
			}
			ifMessageBox.ShowMessage("It is not possible to edit " + typeFunction + " function using the " + functionToEdit + " Panel.", System.Windows.MessageBoxButton.OK, "");
		}

		/// <summary>
		/// Saves both ColorIndex and Color before painting, and sets hasColorChanged so the restore
		/// paths know there is something to undo; on failure only a warning is logged.
		/// </summary>
		private void HighliteCell()
		{
			try
			{
				userColorIndex = myActiveCell.Interior.ColorIndex;
				userColorCell = myActiveCell.Interior.Color;
				myActiveCell.Interior.Color = COLOR_SELECTED;
				hasColorChanged = true;
			}
			catch (Exception ex)
			{
				log.Warn(ex);
			}
		}

		/// <summary>
		/// Uses a local cell variable, so the shared myActiveCell stays unchanged, but the colour
		/// is saved in the shared fields; the finally block restores it once the modal dialog
		/// closes, when the map fails to load, and after errors.
		/// </summary>
		public void FieldPicker(IRibbonControl control1)
		{
			Range myActiveCell = FunctionsAddin.GetActiveCell();
			userColorIndex = myActiveCell.Interior.ColorIndex;
			userColorCell = myActiveCell.Interior.Color;
			try
			{
				myActiveCell.Interior.Color = COLOR_SELECTED;
				ShowWaitingGif();
				if (FieldManager.LoadMap(false))
				{
					MiriNia.View.FieldPicker fieldPicker = new MiriNia.View.FieldPicker(myActiveCell);
					// The animation is closed before ShowDialog, which blocks until the picker is
					// closed.
					CloseWaitingGif();
					fieldPicker.ShowDialog();
				}
			}
			catch (Exception ex)
			{
				log.Error("FieldPicker", ex);
			}
			finally
			{
				if (userColorIndex == -4142)
				{
					myActiveCell.Interior.ColorIndex = userColorIndex;
				}
				else
				{
					myActiveCell.Interior.Color = userColorCell;
				}
			}
		}

		/// <summary>
		/// Same flow as FieldPicker but without painting the cell; the finally block still writes
		/// the saved colour back.
		/// </summary>
		public void PeriodPicker(IRibbonControl control1)
		{
			Range myActiveCell = FunctionsAddin.GetActiveCell();
			userColorIndex = myActiveCell.Interior.ColorIndex;
			userColorCell = myActiveCell.Interior.Color;
			try
			{
				ShowWaitingGif();
				if (FieldManager.LoadMap(false))
				{
					MiriNia.View.PeriodPicker periodPicker = new MiriNia.View.PeriodPicker(myActiveCell);
					CloseWaitingGif();
					periodPicker.ShowDialog();
				}
			}
			catch (Exception ex)
			{
				log.Error("PeriodPicker", ex);
			}
			finally
			{
				if (userColorIndex == -4142)
				{
					myActiveCell.Interior.ColorIndex = userColorIndex;
				}
				else
				{
					myActiveCell.Interior.Color = userColorCell;
				}
			}
		}

		public void ContributionMonitor(IRibbonControl control1)
		{
			try
			{
				// The loading animation covers the time displayMonitor takes to open the monitor.
				ShowWaitingGif();
				FunctionsAddin.displayMonitor();
				CloseWaitingGif();
			}
			catch (Exception ex)
			{
				log.Error("ContributionMonitor", ex);
			}
		}

		/// <summary>
		/// Turns the formula chosen by ExtractInfGet into a map from 1-based parameter position to
		/// parameter text, using the XLParser token list. Nested Excel function calls other than
		/// RTD are gathered as text until their parentheses balance, then evaluated by Excel and
		/// stored as one value. Sheet-name tokens become a quoted prefix of the next parameter, and
		/// FY1, FY2 and FY3 text tokens are wrapped in single quotes.
		/// </summary>
		private Dictionary<int, string> ParseFormula(string functionName = null)
		{
			Dictionary<int, string> parseData = new Dictionary<int, string>();
			int indexCounter = 0;
			string formula = ExtractInfGet(functionName);
			ExcelFormulaParser.Parse(formula);
			ParseTree rootParseTree = ExcelFormulaParser.ParseToTree(formula);
			TokenList tokens = rootParseTree.Tokens;
			string parameter = string.Empty;
			string cachedToken = string.Empty;
			bool isFX = false;
			int openParenthesis = 0;
			foreach (Token element in tokens)
			{
				string tokenName = element.Terminal.OutputTerminal.Name;
				// Tokens in this list are skipped unless they start or continue a nested function
				// call.
				if (Lantetix.Excel.Functions.Constants.IRRELEVANT_TOKEN_FORMULA.Contains(tokenName))
				{
					// Every non-RTD function token opens or deepens nesting, e.g. for TODAY() the
					// count goes to 1 on the function token and back to 0 on ")".
					if (tokenName.EqualsIgnoreCase("ExcelFunction") && !element.Value.ToString().ContainsIgnoreCase("RTD"))
					{
						isFX = true;
						openParenthesis++;
						cachedToken += element.Value.ToString();
					}
					else if (isFX && !tokenName.EqualsIgnoreCase("ExcelFunction"))
					{
						cachedToken += element.Value.ToString();
						if (tokenName.EqualsIgnoreCase(")"))
						{
							openParenthesis--;
							// isFX stays true until the outermost nested call closes, so inner
							// calls are kept in the same cachedToken text.
							isFX = openParenthesis > 0;
							if (openParenthesis <= 0)
							{
								// Excel evaluates the whole gathered call, e.g. "TODAY()", and a
								// null result is stored as an empty string.
								object o = FunctionsAddin.XLapp.Evaluate(cachedToken);
								parameter = ((o != null) ? o.ToString() : string.Empty);
								indexCounter++;
								parseData.Add(indexCounter, parameter);
								parameter = string.Empty;
								cachedToken = string.Empty;
							}
						}
					}
				}
				else if (tokenName.Equals("SheetNameToken") || tokenName.Equals("SheetNameQuotedToken"))
				{
					// Quotes and '!' are stripped and then added back, so Data! and 'Data'! both
					// give 'Data'!, which stays in parameter until the next value token is
					// appended.
					parameter = parameter + "'" + element.Value.ToString().RemoveAll("'").RemoveAll("!") + "'!";
				}
				else
				{
					if (tokenName.Equals("TextToken") && (element.Value.ToString().EqualsIgnoreCase("FY1") || element.Value.ToString().EqualsIgnoreCase("FY2") || element.Value.ToString().EqualsIgnoreCase("FY3")))
					{
						parameter = parameter + "'" + element.Value.ToString().Trim() + "'";
						// The counter is raised before Add, so the first stored parameter gets key
						// 1.
						indexCounter++;
					}
					else if (isFX)
					{
						// Tokens inside a nested call only extend cachedToken and are not stored
						// on their own.
						cachedToken += element.Value.ToString();
						continue;
					}
					else
					{
						parameter += element.Value.ToString().Trim();
						indexCounter++;
					}
					parseData.Add(indexCounter, parameter);
					parameter = string.Empty;
				}
			}
			return parseData;
		}

		/// <summary>
		/// Returns the whole formula when it begins with "=" and the function name (INFGET by
		/// default); otherwise it cuts from the first case-insensitive match up to the next ')' and
		/// adds "=", e.g. "=1+INFGET(A1,B1)*2" gives "=INFGET(A1,B1)". When the name is absent, the
		/// formula is returned unchanged.
		/// </summary>
		internal static string ExtractInfGet(string caller = null)
		{
			string formula = $"{myActiveCell.Formula}";
			string functionText = caller ?? "INFGET";
			if (formula.StartsWithIgnoreCase("=" + functionText))
			{
				return formula;
			}
			int caretPosition = formula.IndexOf(functionText, StringComparison.InvariantCultureIgnoreCase);
			if (caretPosition >= 0)
			{
				for (int i = caretPosition; i < formula.Length; i++)
				{
					if (')'.Equals(formula[i]))
					{
						return "=" + formula.Substring(caretPosition, i - caretPosition + 1);
					}
				}
			}
			return formula;
		}

		/// <summary>
		/// Audits only INFCODECONVERT formulas or INFGET formulas that are not one of the
		/// INFGETHIST, NAME, DETAILS or TABLE variants; other cells get a message. The finally
		/// block closes the loading animation on every path, early returns included, and exceptions
		/// also send a crash report.
		/// </summary>
		public void AuditFormula(IRibbonControl control1)
		{
			bool isCodeConvertAudit = false;
			try
			{
				ShowWaitingGif();
				BackTotheColor();
				myActiveCell = FunctionsAddin.GetActiveCell();
				IfMessageBox ifMessageBox = new IfMessageBox();
				if (myActiveCell.HasFormula)
				{
					if ($"{myActiveCell.Formula}".ContainsIgnoreCase("INFCODECONVERT"))
					{
						isCodeConvertAudit = true;
					}
					else if (!$"{myActiveCell.Formula}".ContainsIgnoreCase("INFGET") || $"{myActiveCell.Formula}".ContainsIgnoreCase("INFGETHIST") || $"{myActiveCell.Formula}".ContainsIgnoreCase("INFGETNAME") || $"{myActiveCell.Formula}".ContainsIgnoreCase("INFGETDETAILS") || $"{myActiveCell.Formula}".ContainsIgnoreCase("INFGETTABLE"))
					{
						ifMessageBox.ShowMessage("This function cannot be audited.", System.Windows.MessageBoxButton.OK, "");
						return;
					}
				}
				else
				{
					ifMessageBox.ShowMessage("Please select a function to audit.", System.Windows.MessageBoxButton.OK, "");
					return;
				}
				// A cell showing an "#Err" text that the error model recognizes is shown as a
				// small JSON object with an Error field instead of being looked up.
				if (((string)myActiveCell.Text).StartsWith("#Err"))
				{
					if (MiriNia.Model.Error.IsAnExcelError((string)myActiveCell.Text))
					{
						JObject myClsData = new JObject();
						myClsData.Add("Error", myActiveCell.Text);
						string value0 = JsonConvert.SerializeObject(myClsData, Formatting.Indented);
						ShowTransparency(null, isCodeConvertAudit, value0);
						return;
					}
				}
				// The parsed parameters of the INFGET call go to the transparency lookup, whose
				// result is serialized for display.
				object myClsData2 = Transparency.GetTransparency(ParseFormula(), isCodeConvertAudit, CacheItemCaller.INFGET);
				ShowTransparency(myClsData2, isCodeConvertAudit);
			}
			catch (Exception ex)
			{
				log.Error("AuditFormula", ex);
				Notifier.ShowError("An error occurred.\nPlease, check the log file!");
				ServerService.sendCrashReport(ex);
			}
			finally
			{
				CloseWaitingGif();
			}
		}

		/// <summary>
		/// Highlights the cell, then shows ready-made JSON when given; otherwise it serializes the
		/// data, or shows the #Err 2001 text when the data is null.
		/// </summary>
		private void ShowTransparency(object myClsData, bool isCodeConvertAudit, string value = null)
		{
			HighliteCell();
			if (value != null)
			{
				ShowAudit(value, isCodeConvertAudit);
				return;
			}
			string value2 = "#Err 2001 - No Transparency available";
			if (myClsData != null)
			{
				value2 = JsonConvert.SerializeObject(myClsData, Formatting.Indented);
			}
			ShowAudit(value2, isCodeConvertAudit);
		}

		/// <summary>
		/// The dispatcher is captured before the await, so the UI work after it is sent back
		/// through RunUtils.RunAndLog; errors show the exception message, and the finally block
		/// always closes the animation.
		/// </summary>
		public async void ShowUserListPanel(IRibbonControl control1)
		{
			ServerService serverService = new ServerService();
			Dispatcher dispatcher = Dispatcher.CurrentDispatcher;
			try
			{
				GetUserListsResponse response = await serverService.GetUserLists();
				RunUtils.RunAndLog(dispatcher, delegate
				{
					ShowWaitingGif();
				});
				FunctionsAddin.GetApiParameters();
				RunUtils.RunAndLog(dispatcher, delegate
				{
					FunctionsAddin.GetActiveCell();
					global::Lantetix.Excel.Functions.View.UserList userList = new global::Lantetix.Excel.Functions.View.UserList();
					userList.LoadData(response);
					ShowTaskPanel(userList, "Download Watchlist");
				});
			}
			catch (Exception ex)
			{
				log.Error(ex);
				RunUtils.RunAndLog(dispatcher, delegate
				{
					RunUtils.ShowErrorMessage("Portfolio list error, contact support! " + ex.Message);
				});
			}
			finally
			{
				RunUtils.RunAndLog(dispatcher, delegate
				{
					CloseWaitingGif();
				});
			}
		}

		/// <summary>
		/// Reuses the pane when HasTaskPanel confirms it belongs to the active workbook and already
		/// holds an InfGetPanel: it reloads the parameters and brings the pane forward. Otherwise a
		/// new panel is built, shown and has its errors cleared. If the field map fails to load,
		/// the cell receives a connection error and its colour is restored.
		/// </summary>
		private void ShowInfGetPanel(List<string> parameters = null, bool newField = false)
		{
			if (FieldManager.LoadMap(false))
			{
				ShowWaitingGif();
				FunctionsAddin.GetApiParameters();
				if (HasTaskPanel())
				{
					_ = _TaskPane.Application;
					ViewControl viewControl = _TaskPane.ContentControl as ViewControl;
					if (!(viewControl.GetChild() is MiriNia.View.InfGetPanel infGetPanel))
					{
						infGetPanel = new MiriNia.View.InfGetPanel();
						infGetPanel.LoadView(parameters, myActiveCell, newField);
						ShowTaskPanel(infGetPanel, "Function: INFGET()");
						infGetPanel.myPanel.RefreshPanel();
						infGetPanel.myPanel.setResultError(null);
					}
					else
					{
						infGetPanel.LoadView(parameters, myActiveCell, newField);
						_TaskPane.Visible = true;
						CloseWaitingGif();
						SetForegroundWindow(viewControl.Handle);
					}
				}
				else
				{
					MiriNia.View.InfGetPanel item = new MiriNia.View.InfGetPanel();
					item.LoadView(parameters, myActiveCell, newField);
					ShowTaskPanel(item, "Function: INFGET()");
					item.myPanel.RefreshPanel();
					item.myPanel.setResultError(null);
				}
			}
			else
			{
				myActiveCell.Formula = MiriNia.Model.Error.displayError("#Err 1008 - Connection Error");
				if (userColorIndex == -4142)
				{
					myActiveCell.Interior.ColorIndex = userColorIndex;
				}
				else
				{
					myActiveCell.Interior.Color = userColorCell;
				}
				// The colour was just restored by hand, so the flag is cleared to stop
				// BackTotheColor from repeating it.
				hasColorChanged = false;
			}
			CloseWaitingGif();
		}

		/// <summary>
		/// Same reuse logic as ShowInfGetPanel but for RTDPanel, keeping the panel in RTDview; on a
		/// map failure the raw error text is written to the cell.
		/// </summary>
		private void ShowRTDPanel(List<string> parameters = null)
		{
			if (RTDFieldManager.LoadMap(false))
			{
				ShowWaitingGif();
				if (HasTaskPanel())
				{
					_ = _TaskPane.Application;
					ViewControl viewControl = _TaskPane.ContentControl as ViewControl;
					RTDview = viewControl.GetChild() as RTDPanel;
					if (RTDview != null)
					{
						RTDview.LoadView(parameters, myActiveCell);
						_TaskPane.Visible = true;
						CloseWaitingGif();
						SetForegroundWindow(viewControl.Handle);
					}
					else
					{
						RTDview = new RTDPanel();
						RTDview.LoadView(parameters, myActiveCell);
						ShowTaskPanel(RTDview, "Function: RTD()");
					}
				}
				else
				{
					RTDview = new RTDPanel();
					RTDview.LoadView(parameters, myActiveCell);
					ShowTaskPanel(RTDview, "Function: RTD()");
				}
			}
			else
			{
				myActiveCell.Formula = "#Err 1008 - Connection Error";
				if (userColorIndex == -4142)
				{
					myActiveCell.Interior.ColorIndex = userColorIndex;
				}
				else
				{
					myActiveCell.Interior.Color = userColorCell;
				}
				hasColorChanged = false;
			}
			CloseWaitingGif();
		}

		/// <summary>
		/// Calls InitializeTasks first, then counts the pane only if its window caption equals the
		/// active workbook's name; any exception returns false, so callers build a fresh pane.
		/// </summary>
		private static bool HasTaskPanel()
		{
			try
			{
				new FunctionsAddin().InitializeTasks();
				if (_TaskPane == null)
				{
					return false;
				}
				dynamic caller = ((dynamic)_TaskPane.Window).Caption;
				return caller == FunctionsAddin.XLapp.ActiveWorkbook.Name;
			}
			catch
			{
				return false;
			}
		}

		/// <summary>
		/// Always deletes the current pane and creates a new one around the control, 400 wide and
		/// docked right with its dock position locked. VisibleStateChange is wired so that closing
		/// the pane runs CloseTaskPane.
		/// </summary>
		public static void ShowTaskPanel(System.Windows.Controls.Control control, string title)
		{
			ClearTaskPane();
			ViewControl value = new ViewControl(control);
			_TaskPane = CustomTaskPaneFactory.CreateCustomTaskPane(value, title);
			_TaskPane.Width = 400;
			_TaskPane.DockPositionRestrict = MsoCTPDockPositionRestrict.msoCTPDockPositionRestrictNoChange;
			_TaskPane.DockPosition = MsoCTPDockPosition.msoCTPDockPositionRight;
			_TaskPane.Visible = true;
			_TaskPane.VisibleStateChange += TaskPane_VisibleStateChange;
			SetForegroundWindow(value.Handle);
		}

		/// <summary>
		/// Same flow as ShowInfGetPanel for the INFGETHIST panel, without the new-field flag.
		/// </summary>
		private void ShowInfGetHistPanel(List<string> parameters = null)
		{
			if (FieldManager.LoadMap(false))
			{
				ShowWaitingGif();
				FunctionsAddin.GetApiParameters();
				if (HasTaskPanel())
				{
					_ = _TaskPane.Application;
					ViewControl viewControl = _TaskPane.ContentControl as ViewControl;
					if (!(viewControl.GetChild() is InfGetHistPanel infGetHistPanel))
					{
						infGetHistPanel = new InfGetHistPanel();
						infGetHistPanel.LoadView(parameters, myActiveCell);
						ShowTaskPanel(infGetHistPanel, "Function: INFGETHIST()");
						infGetHistPanel.myPanel.RefreshPanel();
						infGetHistPanel.myPanel.setResultError(null);
					}
					else
					{
						infGetHistPanel.LoadView(parameters, myActiveCell);
						_TaskPane.Visible = true;
						CloseWaitingGif();
						SetForegroundWindow(viewControl.Handle);
					}
				}
				else
				{
					InfGetHistPanel item = new InfGetHistPanel();
					item.LoadView(parameters, myActiveCell);
					ShowTaskPanel(item, "Function: INFGETHIST()");
					item.myPanel.RefreshPanel();
					item.myPanel.setResultError(null);
				}
			}
			else
			{
				myActiveCell.Formula = MiriNia.Model.Error.displayError("#Err 1008 - Connection Error");
				if (userColorIndex == -4142)
				{
					myActiveCell.Interior.ColorIndex = userColorIndex;
				}
				else
				{
					myActiveCell.Interior.Color = userColorCell;
				}
				hasColorChanged = false;
			}
			CloseWaitingGif();
		}

		/// <summary>
		/// Reacts only when the pane becomes hidden.
		/// </summary>
		private static void TaskPane_VisibleStateChange(CustomTaskPane CustomTaskPaneInst)
		{
			if (_TaskPane != null && !_TaskPane.Visible)
			{
				CloseTaskPane();
			}
		}

		public static void ShowAudit(string json, bool isCodeConvertAudit)
		{
			// With no caller given, ExtractInfGet returns the INFGET call, so the viewer shows
			// that call even when it sits inside a larger formula.
			string formula = ExtractInfGet();
			string rangeAddress = FunctionsAddin.RangeAddress(myActiveCell);
			if (HasTaskPanel())
			{
				if (_TaskPane.ContentControl is ViewControl viewControl && viewControl.GetChild() is MiriNia.AuditViewer.JsonViewerControl item)
				{
					item.LoadView(json, rangeAddress, formula, isCodeConvertAudit);
					_TaskPane.Visible = true;
					return;
				}
				item = new MiriNia.AuditViewer.JsonViewerControl();
				item.LoadView(json, rangeAddress, formula, isCodeConvertAudit);
				ShowTaskPanel(item, "Audit Function");
			}
			else
			{
				MiriNia.AuditViewer.JsonViewerControl item = new MiriNia.AuditViewer.JsonViewerControl();
				item.LoadView(json, rangeAddress, formula, isCodeConvertAudit);
				ShowTaskPanel(item, "Audit Function");
			}
		}

		/// <summary>
		/// Deletes the pane and nulls the field, so HasTaskPanel returns false until ShowTaskPanel
		/// creates a new one.
		/// </summary>
		private static void ClearTaskPane()
		{
			if (_TaskPane != null)
			{
				_TaskPane.Delete();
				_TaskPane = null;
			}
		}

		/// <summary>
		/// Restores the saved colour without checking hasColorChanged, drops the address callback,
		/// hides the pane and resets the panel chosen by its title. The INFGETHIST title is tested
		/// before INFGET because it contains it. Any exception drops the cell reference and deletes
		/// the pane.
		/// </summary>
		public static void CloseTaskPane()
		{
			try
			{
				if (userColorIndex == -4142)
				{
					myActiveCell.Interior.ColorIndex = userColorIndex;
				}
				else
				{
					myActiveCell.Interior.Color = userColorCell;
				}
				hasColorChanged = false;
				GetCellAddress = null;
				// When called from TaskPane_VisibleStateChange the pane is already hidden, so this
				// step is skipped.
				if (_TaskPane.Visible)
				{
					_TaskPane.Visible = false;
				}

				ViewControl item = _TaskPane.ContentControl as ViewControl;
				if (_TaskPane.Title.ContainsIgnoreCase("INFGETHIST"))
				{
					if (item.GetChild() is InfGetHistPanel infGetHistPanel)
					{
						infGetHistPanel.myPanel.RefreshPanel(resetErrors: true);
					}
				}
				else if (_TaskPane.Title.ContainsIgnoreCase("INFGET"))
				{
					MiriNia.View.InfGetPanel infGetPanel = item.GetChild() as MiriNia.View.InfGetPanel;
					// Ends a new-field session: the panel flags are cleared and, if the panel
					// asked for it, the cell's formula is emptied.
					if (Functions.newField)
					{
						infGetPanel.newField = false;
						infGetPanel.applyNewField = false;
						if (infGetPanel.ereaseCell)
						{
							myActiveCell.Formula = string.Empty;
						}
						Functions.newField = false;
					}
					if (infGetPanel != null)
					{
						infGetPanel.myPanel.RefreshPanel(resetErrors: true);
					}
				}
				else if (_TaskPane.Title.ContainsIgnoreCase("RTD"))
				{
					if (item.GetChild() is RTDPanel rTDPanel)
					{
						rTDPanel.myPanel.RefreshPanel(resetErrors: true);
					}
				}
			}
			catch
			{
				myActiveCell = null;
				ClearTaskPane();
			}
		}

		/// <summary>
		/// Replaces any animation still open, so only one is shown at a time.
		/// </summary>
		public static void ShowWaitingGif()
		{
			if (_WaitingGif != null)
			{
				CloseWaitingGif();
			}
			_WaitingGif = new LoadingAnimation();
			_WaitingGif.Show();
		}

		public static void CloseWaitingGif()
		{
			if (_WaitingGif != null)
			{
				_WaitingGif.Close();
				_WaitingGif = null;
			}
		}

		/// <summary>
		/// Blank names are rejected; otherwise Excel resolves the name, and any exception counts as
		/// invalid.
		/// </summary>
		internal static bool IsValidRangeAdress(string rangeName)
		{
			if (string.IsNullOrWhiteSpace(rangeName))
			{
				return false;
			}
			try
			{
				return FunctionsAddin.XLapp.Range[rangeName] != null;
			}
			catch
			{
				return false;
			}
		}

		/// <summary>
		/// Walks every command bar and its controls through their 1-based COM collections and
		/// deletes the first control with the given tag and caption in each bar. The inner loop
		/// breaks after a delete because the control count changes; one failure stops the whole
		/// scan and is logged as a warning.
		/// </summary>
		public static void DeleteOldContextMenu()
		{
			try
			{
				int menuCount = FunctionsAddin.XLapp.CommandBars.Count;
				for (int i = 1; i <= menuCount; i++)
				{
					Microsoft.Office.Core.CommandBar cBar = FunctionsAddin.XLapp.CommandBars[i];
					for (int j = 1; j <= cBar.Controls.Count; j++)
					{
						Microsoft.Office.Core.CommandBarControl element = cBar.Controls[j];
						if (element.Tag.EqualsIgnoreCase("EfContextMenu") && element.Caption.EqualsIgnoreCase("Company Code Lookup"))
						{
							element.Delete();
							break;
						}
					}
				}
			}
			catch (Exception ex)
			{
				log.Warn("DeleteOldContextMenu", ex);
			}
		}

		/// <summary>
		/// Pending INFGET requests mean a recalculation is still running, so the call returns with
		/// a notification. Otherwise it sends activity stats, clears the three caches with the
		/// reset flag and forces Excel to recalculate every formula.
		/// </summary>
		public void RecalculateWorkBook(IRibbonControl ribbonControl, bool reset = true)
		{
			if (FunctionsAddin.cacheInfGet.InfGetPendingCache.Count > 0)
			{
				recalculateInProgress = true;
			}
			else
			{
				recalculateInProgress = false;
			}
			if (recalculateInProgress)
			{
				Notifier.ShowNotification("Recalculation already in progress ...");
				return;
			}
			FunctionsAddin.activity.UpdateStats();
			FunctionsAddin.activity.SendStats();
			FunctionsAddin.cacheInfGetPanel.ClearCache(reset);
			FunctionsAddin.cacheInfGet.ClearCache(reset);
			FunctionsAddin.cacheInfArrays.ClearCache(reset);
			FunctionsAddin.XLapp.CalculateFull();
		}

		/// <summary>
		/// A pressed toggle means errors are shown instead of NA; the choice is saved as "NA" or
		/// "ERROR" and the workbook is recalculated so cells show the new style.
		/// </summary>
		public void setDisplayErrors(IRibbonControl ribbonControl, bool pressed)
		{
			displayNA = !pressed;
			string setValue = displayNA ? "NA" : "ERROR";
			RegEfFull.SetSettingValue("FmDisplayError", setValue);
			RecalculateWorkBook(ribbonControl);
		}

		public bool getDisplayErrors(IRibbonControl ribbonControl)
		{
			return !displayNA;
		}

		public void ShowLoginConnection(IRibbonControl ribbonControl)
		{
			EfFullCommand.XL_MenuConnect();
			ExcelWrapper.OpenEfFull(FunctionsAddin.XLapp);
		}

		public void RefreshWorkbook(IRibbonControl ribbonControl)
		{
			XmlCreator.RefreshWorkbook();
			ExcelWrapper.OpenEfFull(FunctionsAddin.XLapp);
		}

		public void RefreshWorksheet(IRibbonControl ribbonControl)
		{
			XmlCreator.RefreshWorksheet();
			ExcelWrapper.OpenEfFull(FunctionsAddin.XLapp);
		}

		/// <summary>
		/// The quick report and time series handlers differ only in the wizard name, the fromRibbon
		/// flag and the code passed.
		/// </summary>
		public void ShowQuickReportWizardFromRibbon(IRibbonControl ribbonControl)
		{
			XmlCreator.ShowNewWizard("NEW_QR", fromRibbon: true, "QR21");
		}

		public void ShowTimeSeriesWizardFromRibbon(IRibbonControl ribbonControl)
		{
			XmlCreator.ShowNewWizard("NEW_TS", fromRibbon: true, "TS21");
		}

		public void ShowQuickReportWizard(IRibbonControl ribbonControl)
		{
			XmlCreator.ShowNewWizard("NEW_QR", fromRibbon: false, "QR21");
		}

		public void ShowTimeSeriesWizard(IRibbonControl ribbonControl)
		{
			XmlCreator.ShowNewWizard("NEW_TS", fromRibbon: false, "TS21");
		}

		/// <summary>
		/// These handlers each forward a fixed command name to XmlCreator.CommandXml.
		/// </summary>
		public void DownloadMyList(IRibbonControl ribbonControl)
		{
			XmlCreator.CommandXml("DownLoadMyList");
		}

		public void DownloadMyPortfolio(IRibbonControl ribbonControl)
		{
			XmlCreator.CommandXml("DownloadMyPortfolio");
		}

		public void DownloadIndexConstituents(IRibbonControl ribbonControl)
		{
			XmlCreator.CommandXml("ListIndex");
		}

		public void DownloadCompanyPeers(IRibbonControl ribbonControl)
		{
			XmlCreator.CommandXml("ListPeergroup");
		}

		public void AnalyticsLibrary(IRibbonControl ribbonControl)
		{
			XmlCreator.CommandXml("ShowModelLibrary");
		}

		/// <summary>
		/// Asks for confirmation only when the engine process is already running; otherwise it
		/// restarts without asking. It closes the engine, waits 300 ms, ends the manager process,
		/// then reports whether the relaunch succeeded.
		/// </summary>
		public void RestartEngine(IRibbonControl ribbonControl)
		{
			IfMessageBox ifMessageBox = new IfMessageBox();
			MessageReport messageReport = MessageReport.OK;
			if (ProcessInfo.IsAlreadyRunning("FenraLin.exe"))
			{
				messageReport = ifMessageBox.ShowMessage("Are you sure you want to restart the engine?", System.Windows.MessageBoxButton.OKCancel);
			}
			if (messageReport == MessageReport.OK)
			{
				IfEngine.CloseEngine();
				Thread.Sleep(300);
				SocketClient.killIDPManager();
				if (IfEngine.LaunchEngine())
				{
					Notifier.ShowNotification("Engine restarted successfully!");
				}
				else
				{
					Notifier.ShowError("Error : Engine not running");
				}
			}
		}

		public void ShowSettings(IRibbonControl ribbonControl)
		{
			XmlCreator.CommandXml("ShowOptions");
		}

		public void HelpCenter(IRibbonControl ribbonControl)
		{
			XmlCreator.CommandXml("ShowHelp");
		}

		public void ServiceStatus(IRibbonControl ribbonControl)
		{
			XmlCreator.CommandXml("ShowServiceStatus");
		}

		public void KnowledgeBase(IRibbonControl ribbonControl)
		{
			XmlCreator.CommandXml("ShowKB");
		}

		public void MailToSupport(IRibbonControl ribbonControl)
		{
			XmlCreator.CommandXml("ReportDebug");
		}

		public void WhatIsNew(IRibbonControl ribbonControl)
		{
			XmlCreator.CommandXml("ShowNews");
		}

		public void ShowAbout(IRibbonControl ribbonControl)
		{
			XmlCreator.CommandXml("ShowAbout");
		}

		/// <summary>
		/// Shows a message instead of the chains command when that option is disabled in settings.
		/// </summary>
		public void ShowChains(IRibbonControl ribbonControl)
		{
			if (RegEfFull.DisableChainsOption())
			{
				IfMessageBox ifMessageBox = new IfMessageBox();
				ifMessageBox.ShowMessage("This feature will be available soon", System.Windows.MessageBoxButton.OK, "");
			}
			else
			{
				XmlCreator.CommandXml("ShowChains");
			}
		}

		public void UploadList(IRibbonControl ribbonControl)
		{
			XmlCreator.ShowNewWizard("UploadList", fromRibbon: false, "");
		}

		public void QuickLookup(IRibbonControl ribbonControl)
		{
			XmlCreator.QuickLookup(FunctionsAddin.GetActiveCell(), sync: false, interactiveCL: true);
		}

		public void AdvancedLookup(IRibbonControl ribbonControl)
		{
			XmlCreator.AdvancedLookup();
		}

		/// <summary>
		/// Opens the INFGET help page with the system's default handler.
		/// </summary>
		public void HelpInfget(IRibbonControl ribbonControl)
		{
			Process.Start("https://helpcenter.example/excel-add-in/latest/?contentKey=111");
		}

		public bool btnGetVisible(IRibbonControl ribbonControl)
		{
			if (RegEfFull.isLantetixPartner())
			{
				return true;
			}
			return false;
		}

		/// <summary>
		/// The entry is visible only for a partner who is not an investment manager, with the
		/// manager enabled and contribution turned on.
		/// </summary>
		public bool entryGetVisible(IRibbonControl ribbonControl)
		{
			if (!RegEfFull.isLantetixPartner() || RegEfFull.isInvestmentManager() || RegEfFull.DisableIDPManager())
			{
				return false;
			}
			if (!RegEfFull.EnableContribution())
			{
				return false;
			}
			return true;
		}

		/// <summary>
		/// Partners see a label that also names portfolios.
		/// </summary>
		public string ListLabel(IRibbonControl ribbonControl)
		{
			if (RegEfFull.isLantetixPartner())
			{
				return "Lists/Portfolios";
			}
			return "Lists";
		}

		/// <summary>
		/// Maps the control ids video1 to video8, compared case-insensitively, to tutorial pages;
		/// any other id falls back to a fixed relative target.
		/// </summary>
		public void ShowVideo(IRibbonControl ribbonControl)
		{
			if (ribbonControl.Id.EqualsIgnoreCase("video1"))
			{
				Process.Start("https://helpcenter.example/excel-add-in/latest/video-tutorials#id-.video-tutorialsvlatest-CompanyAnalytics");
			}
			else if (ribbonControl.Id.EqualsIgnoreCase("video2"))
			{
				Process.Start("https://helpcenter.example/excel-add-in/latest/video-tutorials#id-.video-tutorialsvlatest-InfgetPanel");
			}
			else if (ribbonControl.Id.EqualsIgnoreCase("video3"))
			{
				Process.Start("https://helpcenter.example/excel-add-in/latest/video-tutorials#id-.video-tutorialsvlatest-Overview");
			}
			else if (ribbonControl.Id.EqualsIgnoreCase("video4"))
			{
				Process.Start("https://helpcenter.example/excel-add-in/latest/video-tutorials#id-.video-tutorialsvlatest-AdvancedParameters");
			}
			else if (ribbonControl.Id.EqualsIgnoreCase("video5"))
			{
				Process.Start("https://helpcenter.example/excel-add-in/latest/video-tutorials#id-.video-tutorialsvlatest-Period_Date");
			}
			else if (ribbonControl.Id.EqualsIgnoreCase("video6"))
			{
				Process.Start("https://helpcenter.example/excel-add-in/latest/video-tutorials#id-.video-tutorialsvlatest-BuildModel");
			}
			else if (ribbonControl.Id.EqualsIgnoreCase("video7"))
			{
				Process.Start("https://helpcenter.example/excel-add-in/latest/video-tutorials#id-.video-tutorialsvlatest-Calculation");
			}
			else if (ribbonControl.Id.EqualsIgnoreCase("video8"))
			{
				Process.Start("https://helpcenter.example/excel-add-in/latest/video-tutorials#id-.video-tutorialsvlatest-Calculation_TS");
			}
			else
			{
				Process.Start("video-tutorials");
			}
		}
	}
}
