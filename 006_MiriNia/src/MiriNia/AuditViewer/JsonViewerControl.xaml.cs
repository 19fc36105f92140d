/*
 * Shows a JSON string as an expandable tree, next to a cell address and formula text. LoadView may
 * rewrite the JSON, parses it into one root token and binds it to the tree. ToggleItems and
 * Recurse then expand the first item, waiting for lazily generated containers if needed. Ctrl+C
 * copies the selected property as "name : value".
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using MiriNia.View;
using Lantetix.Excel.Common.View.Notification;
using Newtonsoft.Json.Linq;

namespace MiriNia.AuditViewer
{
	public partial class JsonViewerControl : UserControl
	{
		const System.Windows.Controls.Primitives.GeneratorStatus Generated = System.Windows.Controls.Primitives.GeneratorStatus.ContainersGenerated;

		public JsonViewerControl()
		{
			InitializeComponent();
			this.DataContext = new InfGetContext();
		}

		public void LoadView(string json, string cellAddress, string formula, bool isCodeConvertAudit)
		{
			ViewController.UpdateDarkThemeInfo();
			txtInfo.Text = formula;
			lblCellTarget.Text = cellAddress;
			// ItemsSource needs a collection, so the single parsed token is wrapped in a
			// one-element list and becomes the tree's only top node.
			List<JToken> roots = new List<JToken>();
			try
			{
				if (!isCodeConvertAudit)
					json = ReWriteJson(json);

				JToken root = JToken.Parse(json);
				if (root != null)
					roots.Add(root);

				JsonTreeView.ItemsSource = roots;
				ToggleItems(JsonTreeView, JsonTreeView.Items, true);
			}
			catch (Exception)
			{
				// If rewriting or parsing throws, ItemsSource is never reassigned, so the tree
				// keeps its earlier content and only a three-second notice appears.
				Notifier.ShowError("An error occurred.\nPlease, check the log file!", 3000);
			}
		}

		/// <summary>
		/// This is plain text replacement, not JSON parsing: {"id":7} becomes {"FieldId":7}. The
		/// "IsNullVal": false form with a trailing comma is removed first so that comma goes with
		/// it. Only this exact spacing matches.
		/// </summary>
		private string ReWriteJson(string json)
		{
			json = json.Replace("\"Id\":", "\"FieldId\":");
			json = json.Replace("\"id\":", "\"FieldId\":");
			json = json.Replace("\"IsNullVal\": false,", "");
			json = json.Replace("\"IsNullVal\": false", "");
			return json;
		}

		private void ToggleItems(ItemsControl parentContainer, ItemCollection items, bool isExpanded)
		{
			if (JsonTreeView.Items.IsEmpty)
				return;

			ItemContainerGenerator itemGen = parentContainer.ItemContainerGenerator;
			if (itemGen.Status == Generated)
			{
				Recurse(items, isExpanded, itemGen);
				return;
			}

			// When containers are not ready, this handler runs on every status change, and Recurse
			// ignores each call until generation has finished.
			itemGen.StatusChanged += (sender, args) => Recurse(items, isExpanded, itemGen);
		}

		/// <summary>
		/// Only the first item of a level is expanded. If its first child is a JProperty named
		/// "data", that deeper level is expanded too, with true rather than isExpanded.
		/// </summary>
		private void Recurse(ItemCollection items, bool isExpanded, ItemContainerGenerator itemGen)
		{
			if (itemGen.Status != Generated || items.Count == 0)
				return;

			TreeViewItem container = itemGen.ContainerFromItem(items[0]) as TreeViewItem;
			container.IsExpanded = isExpanded;
			if (container.Items.Count == 0)
				return;

			JProperty firstProperty = container.Items[0] as JProperty;
			if (firstProperty != null && firstProperty.Name == "data")
				ToggleItems(container, container.Items, true);
		}

		private void JsonTreeView_KeyDown(object sender, KeyEventArgs e)
		{
			if (e.Key == Key.C && (Keyboard.Modifiers & ModifierKeys.Control) == ModifierKeys.Control)
			{
				JProperty selected = JsonTreeView.SelectedItem as JProperty;
				if (selected != null)
					Clipboard.SetText(string.Format("{0} : {1}", selected.Name, selected.Value));
			}
		}

		private void INFGETLinkHelp_click(object sender, RoutedEventArgs e)
		{
			Process.Start("https://help.example/excel-add-in/latest/?contentKey=113");
		}
	}
}
