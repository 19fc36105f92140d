/*
 * Holds a searchable list of fields for binding, plus brushes and a logo image picked on each read
 * from ViewController.IsDarkTheme. StartFiels must run before SearchField, since it fills the
 * private _fields list that every search reads. Each search builds a new FieldSource collection
 * instead of editing the old one. It also writes into each matching field's FullName the text that
 * matched, its name or an alias.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Threading;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using Lantetix.Excel.Common.Utils;
using Lantetix.Excel.Common.View.Model;
using MiriNia.Model;
using System.Diagnostics;

namespace MiriNia.View
{
	public class InfGetContext : BaseViewModel
	{
		public ObservableCollection<ListCompanyViewModel> Companies { get; set; }

		public ObservableCollection<Field> FieldSource { get; private set; }

		private List<Field> _fields;

		/// <summary>
		/// Copies the input so later searches work on a stable list, and resets FullName to Name so
		/// the unfiltered list shows plain names.
		/// </summary>
		public void StartFiels(IEnumerable<Field> fields)
		{
			_fields = fields.ToList();
			_fields.ForEach(f => f.FullName = f.Name);
			FieldSource = new ObservableCollection<Field>(_fields);
		}

		/// <summary>
		/// Blank input restores the full list; otherwise exact hits go to the front and partial
		/// hits are appended in list order.
		/// </summary>
		public void SearchField(string currentFilter)
		{
			Stopwatch stopWatch = new Stopwatch();
			stopWatch.Start();
			try
			{

				if (string.IsNullOrWhiteSpace(currentFilter))
				{
					_fields.ForEach(f => f.FullName = f.Name);
					FieldSource = new ObservableCollection<Field>(_fields);
					return;
				}

				// Trimming happens after the blank check, so "  ebit " is searched as "ebit".
				currentFilter = currentFilter.Trim();

				var orderedResult = new List<Field>();
				foreach (var field in _fields)
				{
					// Fields with an empty FieldId never appear in a filtered result.
					if (!field.FieldId.IsEmpty())
					{
						if (currentFilter.EqualsIgnoreCase(field.FieldId))
						{
							field.FullName = field.Name;
							// Inserting at 0 puts later exact matches before earlier ones, so the
							// last exact hit in _fields ends up first.
							orderedResult.Insert(0, field);
						}
						else if (currentFilter.EqualsIgnoreCase(field.Name))
						{
							field.FullName = field.Name;
							orderedResult.Insert(0, field);
						}
						else if (FilterContains(field.FieldId, currentFilter))
						{
							field.FullName = field.Name;
							orderedResult.Add(field);
						}
						else if (FilterContains(field.Name, currentFilter))
						{
							field.FullName = field.Name;
							orderedResult.Add(field);
						}
						else if (field.Alias != null && field.Alias.Any())
						{
							var found = false;
							foreach (var alias in field.Alias)
							{
								if (currentFilter.EqualsIgnoreCase(alias))
								{
									field.FullName = alias;
									orderedResult.Insert(0, field);
									found = true;
									break;
								}
							}

							if (!found)
							{
								foreach (var alias in field.Alias)
								{
									if (FilterContains(alias, currentFilter))
									{
										field.FullName = alias;
										orderedResult.Add(field);
										break;
									}
								}
							}
						}


					}
				}

				// No match yields null rather than an empty collection.
				if (orderedResult.Any())
				{
					FieldSource = new ObservableCollection<Field>(orderedResult);
				}
				else
				{
					FieldSource = null;
				}
			}
			catch (ThreadAbortException)
			{

			}
			catch (Exception)
			{
				// On any other exception the full list is shown again, keeping whatever FullName
				// values the interrupted pass left.
				FieldSource = new ObservableCollection<Field>(_fields);
			}
			finally
			{
				stopWatch.Stop();
				TimeSpan ts = stopWatch.Elapsed;
				string elapsedTime = string.Format("{0:00}:{1:00}:{2:00}.{3:00}", ts.Hours, ts.Minutes, ts.Seconds, ts.Milliseconds / 10);
			}
		}

		/// <summary>
		/// Matches the filter at the start of the text or at a word start after a space or slash,
		/// ignoring case; "EBIT/Share" matches "sh" but not "hare". A filter of exactly "/" is
		/// found anywhere, case-sensitively.
		/// </summary>
		private static bool FilterContains(string text, string filter)
		{
			if ("/".Equals(filter))
			{
				return text.Contains(filter);
			}

			return text.StartsWithIgnoreCase(filter) || text.ContainsIgnoreCase(" " + filter) || text.ContainsIgnoreCase("/" + filter);
		}

		public Brush TextBlockColor
		{
			get
			{
				if (ViewController.IsDarkTheme)
					return Brushes.White;
				return Brushes.Black;
			}
		}

		public Brush InfoColor
		{
			get
			{
				if (ViewController.IsDarkTheme)
					return Brushes.LightGray;
				return Brushes.DimGray;
			}
		}

		public Brush TextErrorColor
		{
			get
			{
				if (ViewController.IsDarkTheme)
					return new SolidColorBrush(Color.FromArgb(255, 255, 80, 80)); // RED 
				return new SolidColorBrush(Color.FromArgb(255, 191, 55, 58)); // RED 
			}
		}

		public Brush TextContributionColor
		{
			get
			{
				if (ViewController.IsDarkTheme)
					return Brushes.Orange;
				return Brushes.Red;
			}
		}

		public Brush ButtonColor
		{
			get
			{
				return new SolidColorBrush(Color.FromArgb(255, 9, 120, 168)); // Dark-Blue
			}
		}

		public Brush ButtonBorderColor
		{
			get
			{
				// In the dark theme the border is white at alpha 204 of 255, about 80 percent
				// opaque.
				if (ViewController.IsDarkTheme)
					return new SolidColorBrush(Color.FromArgb(204, 255, 255, 255));
				return new SolidColorBrush(Color.FromArgb(255, 0, 63, 90)); // Dark-Blue
			}
		}

		public Brush TitleColor
		{
			get
			{
				if (ViewController.IsDarkTheme)
					return Brushes.LightBlue;
				return new SolidColorBrush(Color.FromArgb(255, 2, 84, 122));  // Dark-Blue
			}
		}

		public Brush ResultColor
		{
			get
			{
				if (ViewController.IsDarkTheme)
					return Brushes.LightGreen;
				return new SolidColorBrush(Color.FromArgb(255, 0, 100, 0));  // Dark-Green
			}
		}

		public Brush HyperlinkColor
		{
			get
			{
				if (ViewController.IsDarkTheme)
					return new SolidColorBrush(Color.FromArgb(255, 105, 188, 223));

				return new SolidColorBrush(Color.FromArgb(255, 9, 120, 168)); // Dark-Blue
			}
		}

		public Brush BorderColor
		{
			get
			{
				return new SolidColorBrush(Color.FromArgb(255, 171, 173, 179));
			}
		}

		public Brush BorderDarkColor
		{
			get
			{
				return Brushes.Black;
			}
		}

		public Brush SelectedBorderColor
		{
			get
			{
				return new SolidColorBrush(Color.FromArgb(255, 1, 255, 24));
			}
		}

		public Brush BackgroundColor
		{
			get
			{
				if (ViewController.IsDarkTheme)
					return Brushes.DimGray;
				// Alpha 0 makes the light-theme background fully transparent despite its gray
				// channels.
				return new SolidColorBrush(Color.FromArgb(0, 215, 215, 215));
			}
		}

		/// <summary>
		/// Each read loads a new image, choosing the negative logo for the dark theme.
		/// </summary>
		public BitmapImage ImageLogo
		{
			get
			{
				if (ViewController.IsDarkTheme)
					return new BitmapImage(new Uri("pack://application:,,,/Lantetix.Excel.Common;component/Images/LogoIA_negative.png", UriKind.RelativeOrAbsolute));
				return new BitmapImage(new Uri("pack://application:,,,/Lantetix.Excel.Common;component/Images/LogoIA.png", UriKind.RelativeOrAbsolute));
			}
		}
	}
}
