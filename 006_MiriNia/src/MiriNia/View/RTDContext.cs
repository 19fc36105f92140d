/*
 * Serves as the view model for choosing real-time data fields and instruments. It holds a field
 * list and publishes a filtered copy in FieldSource, ranked by how closely each field's id, name
 * or alias matches the typed filter. It also exposes theme-dependent brushes and a logo,
 * re-evaluated from ViewController.IsDarkTheme on every read. InstrumentViewModel carries an
 * instrument's descriptive data and picks a flag image from its country.
 */
using Lantetix.Excel.Common.Utils;
using Lantetix.Excel.Common.View.Model;
using MiriNia.Model;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.Linq;
using System.Threading;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using System.Windows.Media.TextFormatting;

namespace MiriNia.View
{
    public class RTDContext : BaseViewModel
    {
        /// <summary>
        /// This backing list is filled by StartFiels and is the source for every search, so
        /// StartFiels must run before SearchField.
        /// </summary>
        private List<RTDFields> _fields;
        public ObservableCollection<InstrumentViewModel> Companies { get; set; }
        public ObservableCollection<RTDFields> FieldSource { get; private set; }

        /// <summary>
        /// Copies the fields, resets each FullName to its name, and publishes the whole list as
        /// FieldSource.
        /// </summary>
        public void StartFiels(IEnumerable<RTDFields> fields)
        {
            _fields = fields.ToList();
            // Assign the full name to the fields
            _fields.ForEach(f =>
            {
                f.FullName = f.name;
            });

            FieldSource = new ObservableCollection<RTDFields>(_fields);

        }


        /// <summary>
        /// Rebuilds FieldSource for the filter. Exact id, name or alias matches go to the front,
        /// partial matches go after them, and the original list is restored on an empty filter or
        /// an error.
        /// </summary>
        public void SearchField(string currentFilter)
        {
            var stopwatch = new Stopwatch();
            stopwatch.Start();
            try
            {
                // An empty or whitespace filter restores every field with its plain name.
                if (string.IsNullOrWhiteSpace(currentFilter))
                {
                    // Assign the full name to the fields
                    _fields.ForEach(f =>
                    {
                        f.FullName = f.name;
                    });
                    FieldSource = new ObservableCollection<RTDFields>(_fields);
                    return;
                }

                currentFilter = currentFilter.Trim();
                var filteredFields = new List<RTDFields>();

                foreach (var field in _fields)
                {
                    // Fields with an empty rtd_field_id are never shown in filtered results.
                    if (field.rtd_field_id.IsEmpty()) continue;

                    // Exact matches are inserted at index 0, so a later exact match ends up ahead
                    // of an earlier one in the result.
                    if (currentFilter.EqualsIgnoreCase(field.rtd_field_id))
                    {
                        filteredFields.Insert(0, field);
                        continue;
                    }
                    if (currentFilter.EqualsIgnoreCase(field.name))
                    {
                        filteredFields.Insert(0, field);
                        continue;
                    }

                    // Partial matches are appended in source order after all exact matches.
                    if (FilterContains(field.rtd_field_id, currentFilter))
                    {
                        filteredFields.Add(field);
                        continue;
                    }

                    if (FilterContains(field.name, currentFilter))
                    {
                        filteredFields.Add(field);
                        continue;
                    }

                    // The alias is tested only after id and name have failed both the exact and
                    // the partial checks.
                    var isEqualBeginning = false;
                    if (currentFilter.EqualsIgnoreCase(field.alias))
                    {
                        filteredFields.Insert(0, field);
                        isEqualBeginning = true;
                        continue;
                    }

                    if (!isEqualBeginning && FilterContains(field.alias, currentFilter))
                    {
                        filteredFields.Add(field);
                    }
                }

                // No match sets FieldSource to null rather than to an empty collection.
                if (filteredFields.Any())
                    FieldSource = new ObservableCollection<RTDFields>(filteredFields);
                else
                    FieldSource = null;
            }
            catch (ThreadAbortException)
            {
            }
            catch (Exception)
            {
                // Any other failure falls back to showing the full list.
                FieldSource = new ObservableCollection<RTDFields>(_fields);
            }
            finally
            {
                stopwatch.Stop();
                var ts = stopwatch.Elapsed;
                // Milliseconds divided by 10 give hundredths; for example, 1 s 234 ms formats as
                // 00:00:01.23.
                var elapsedTime = $"{ts.Hours:00}:{ts.Minutes:00}:{ts.Seconds:00}.{ts.Milliseconds / 10:00}";
            }
        }

        /// <summary>
        /// Matches when the filter starts the text or starts a word after a space or a slash. For
        /// example, "price" matches "Last Price" and "/Price" but not "Lastprice".
        /// </summary>
        private static bool FilterContains(string text, string filter)
        {
            // A filter of exactly "/" uses a plain Contains instead of the word-start rules.
            if ("/".Equals(filter))
                return text.Contains(filter);

            return text.StartsWithIgnoreCase(filter) ||
                   text.ContainsIgnoreCase(" " + filter) ||
                   // labels may begin with /
                   text.ContainsIgnoreCase("/" + filter);
        }
        /// <summary>
        /// Each brush property checks the theme when it is read, and most create a new brush every
        /// time.
        /// </summary>
        public Brush TextBlockColor => ViewController.IsDarkTheme ? Brushes.White : Brushes.Black;
        public Brush InfoColor => ViewController.IsDarkTheme ? Brushes.LightGray : Brushes.DimGray;
        public Brush TextErrorColor => ViewController.IsDarkTheme ? new SolidColorBrush(Color.FromArgb(0xFF, 0xFF, 0x50, 0x50)) : new SolidColorBrush(Color.FromArgb(0xFF, 0xBF, 0x37, 0x3A));
        public Brush TextContributionColor => ViewController.IsDarkTheme ? Brushes.Orange : Brushes.Red;
        public Brush ButtonColor => new SolidColorBrush(Color.FromArgb(0xFF, 0x09, 0x78, 0xA8));
        public Brush ButtonBorderColor => ViewController.IsDarkTheme ? new SolidColorBrush(Color.FromArgb(0xCC, 0xFF, 0xFF, 0xFF)) : new SolidColorBrush(Color.FromArgb(0xFF, 0x00, 0x3F, 0x5A));
        public Brush TitleColor => ViewController.IsDarkTheme ? Brushes.LightBlue : new SolidColorBrush(Color.FromArgb(0xFF, 0x02, 0x54, 0x7A));
        public Brush ResultColor => ViewController.IsDarkTheme ? Brushes.LightGreen : new SolidColorBrush(Color.FromArgb(0xFF, 0x00, 0x64, 0x00));
        public Brush HyperlinkColor => ViewController.IsDarkTheme ? new SolidColorBrush(Color.FromArgb(0xFF, 0x69, 0xBC, 0xDF)) : new SolidColorBrush(Color.FromArgb(0xFF, 0x09, 0x78, 0xA8));
        public Brush BorderColor => new SolidColorBrush(Color.FromArgb(0xFF, 0xAB, 0xAD, 0xB3));
        public Brush BorderDarkColor => Brushes.Black;
        public Brush SelectedBorderColor => new SolidColorBrush(Color.FromArgb(0xFF, 0x01, 0xFF, 0x18));
        /// <summary>
        /// The light-theme background has alpha 0x00, so it is fully transparent.
        /// </summary>
        public Brush BackgroundColor => ViewController.IsDarkTheme ? Brushes.DimGray : new SolidColorBrush(Color.FromArgb(0x00, 0xD7, 0xD7, 0xD7));
        /// <summary>
        /// The dark theme uses the negative variant of the logo so it shows on a dark background.
        /// </summary>
        public BitmapImage ImageLogo => ViewController.IsDarkTheme ? new BitmapImage(new Uri("pack://application:,,,/Lantetix.Excel.Common;component/Images/LogoIA_negative.png", UriKind.RelativeOrAbsolute)) :
           new BitmapImage(new Uri("pack://application:,,,/Lantetix.Excel.Common;component/Images/LogoIA.png", UriKind.RelativeOrAbsolute));
    }
}

namespace MiriNia.View
{
    /// <summary>
    /// Holds one instrument's display data; ImageFlag builds its image from Country each time it is
    /// read.
    /// </summary>
    public class InstrumentViewModel: BaseViewModel
    {
        public string Country { get; set; }
        public string Name { get; set; }
        public string Code { get; set; }
        public string GALSATO_key { get; set; }
        public string Market { get; set; }
        public int Sort { get; set; }
        public string TypeDescription { get; set; }
        public string InstrumentType { get; set; }
        public DateTime LastModification { get; set; }
        public BitmapImage ImageFlag
        {
            get
            {
                // Only a null Country gets the add-in icon; any other value, for example "FR",
                // becomes drap_FR.png in the shared image assembly.
                if (Country == null)
                    return new BitmapImage(new Uri("pack://application:,,,/Lantetix.Excel.Common;component/Images/Addin_icon.png", UriKind.RelativeOrAbsolute));
                return new BitmapImage(new Uri("pack://application:,,,/Lantetix.Excel.Common;component/Images/drap_" + Country + ".png", UriKind.RelativeOrAbsolute));
            }
        }
    }
}
