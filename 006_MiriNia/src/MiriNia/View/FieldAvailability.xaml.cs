/*
 * Builds an availability table inside the control's grid for one Field: a header block of source
 * and market columns, then one row per entry in the field's Models map, with a dot under each
 * market that entry lists. updateData is the entry point: ClearData rebuilds the grid's columns
 * and its two header rows and resets the row counter, then SetData appends rows, calling AddLine
 * before each one. The shared indexLine counter keeps header rows, separator lines and content
 * rows aligned, so rows must be added through AddLine after ClearData has run.
 */
using MiriNia.Model;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Shapes;

namespace MiriNia.View
{
    /// <summary>
    /// Lógica de interacción para FieldAvailability.xaml
    /// </summary>
    public partial class FieldAvailability : UserControl
    {
        /// <summary>
        /// Alias of myGrid, set in the constructor; both names refer to the same grid below.
        /// </summary>
        private Grid grid { get; set; }

        /// <summary>
        /// Index of the row last written. ClearData leaves it at 1 (the subheader row), and AddLine
        /// advances it before each content row.
        /// </summary>
        private int indexLine = 0;

        public FieldAvailability()
        {
            InitializeComponent();
            grid = myGrid;

        }

        /// <summary>
        /// The grid is rebuilt from scratch on every call, so rows from a previously shown field
        /// never pile up when the same instance is reused. A null field leaves only the headers.
        /// </summary>
        public void updateData(Field field = null) {
            this.ClearData();
            this.SetData(field);
        }

        /// <summary>
        /// Lays out five columns, 100 wide for the source name and then four of 70, though headers
        /// use only columns 0 to 3. Row 0 gets the short titles and row 1 the long market names;
        /// the source cell of row 1 stays empty.
        /// </summary>
        private void ClearData() {
            this.grid.Children.Clear();
            this.indexLine = 0;
            myGrid.RowDefinitions.Clear();
            myGrid.ColumnDefinitions.Clear();

            TextBlock indSourceTextBlock = new TextBlock();
            TextBlock indTextBlock = new TextBlock();
            TextBlock bnkTextBlock = new TextBlock();
            TextBlock insTextBlock = new TextBlock();

            indSourceTextBlock.Style = (Style)this.Resources["TooltipNameHeaderStyle"];
            indTextBlock.Style = (Style)this.Resources["TooltipHeaderStyle"];
            bnkTextBlock.Style = (Style)this.Resources["TooltipHeaderStyle"];
            insTextBlock.Style = (Style)this.Resources["TooltipHeaderStyle"];
            indSourceTextBlock.Text = "SOURCE";
            indTextBlock.Text = "IND";
            bnkTextBlock.Text = "BNK";
            insTextBlock.Text = "INS";

            TextBlock indSubHeaderTextBlock = new TextBlock();
            TextBlock bnkSubHeaderTextBlock = new TextBlock();
            TextBlock insSubHeaderTextBlock = new TextBlock();

            indSubHeaderTextBlock.Style = (Style)this.Resources["TooltipSubHeaderStyle"];
            bnkSubHeaderTextBlock.Style = (Style)this.Resources["TooltipSubHeaderStyle"];
            insSubHeaderTextBlock.Style = (Style)this.Resources["TooltipSubHeaderStyle"];
            indSubHeaderTextBlock.Text = "Industrial";
            bnkSubHeaderTextBlock.Text = "Bank";
            insSubHeaderTextBlock.Text = "Insurance";

            myGrid.RowDefinitions.Add(new RowDefinition());
            myGrid.RowDefinitions.Add(new RowDefinition());
            myGrid.ColumnDefinitions.Add(new ColumnDefinition { Width = new GridLength(100) });
            for (int i = 0; i < 4; i++)
            {
                myGrid.ColumnDefinitions.Add(new ColumnDefinition { Width = new GridLength(70) });
            }

            Grid.SetColumn(indSourceTextBlock, 0);
            Grid.SetRow(indSourceTextBlock, this.indexLine);
            grid.Children.Add(indSourceTextBlock);

            Grid.SetColumn(indTextBlock, 1);
            Grid.SetRow(indTextBlock, this.indexLine);
            grid.Children.Add(indTextBlock);

            Grid.SetColumn(bnkTextBlock, 2);
            Grid.SetRow(bnkTextBlock, this.indexLine);
            grid.Children.Add(bnkTextBlock);

            Grid.SetColumn(insTextBlock, 3);
            Grid.SetRow(insTextBlock, this.indexLine);
            grid.Children.Add(insTextBlock);

            // Move to row 1 so each subheader sits under its title.
            this.indexLine++;

            Grid.SetColumn(indSubHeaderTextBlock, 1);
            Grid.SetRow(indSubHeaderTextBlock, this.indexLine);
            grid.Children.Add(indSubHeaderTextBlock);

            Grid.SetColumn(bnkSubHeaderTextBlock, 2);
            Grid.SetRow(bnkSubHeaderTextBlock, this.indexLine);
            grid.Children.Add(bnkSubHeaderTextBlock);

            Grid.SetColumn(insSubHeaderTextBlock, 3);
            Grid.SetRow(insSubHeaderTextBlock, this.indexLine);
            grid.Children.Add(insSubHeaderTextBlock);
        }

        /// <summary>
        /// Each key/value pair of Models becomes one row: the key picks the label in column 0, and
        /// each market code in the list fills one column. An unrecognized key leaves the label
        /// blank, and unknown market codes are skipped, so their columns stay empty.
        /// </summary>
        public void SetData(Field field) {
            if (field == null)
            {
                return;
            }

            Dictionary<string, List<string>> models = field.Models;
            if (models != null && models.Any())
            {
                foreach (var itemModel in field.Models)
                {
                    // Allocates the next row and draws its separator before the cells are placed
                    // at the same indexLine. Example: after ClearData indexLine is 1, so the first
                    // model lands in row 2 and the second in row 3.
                    this.AddLine();

                    TextBlock nameTextBlock = new TextBlock();
                    TextBlock indTextBlock = new TextBlock();
                    TextBlock bnkTextBlock = new TextBlock();
                    TextBlock insTextBlock = new TextBlock();

                    nameTextBlock.Style = (Style)this.Resources["TooltipNameStyle"];
                    indTextBlock.Style = (Style)this.Resources["TooltipValueStyle"];
                    bnkTextBlock.Style = (Style)this.Resources["TooltipValueStyle"];
                    insTextBlock.Style = (Style)this.Resources["TooltipValueStyle"];

                    string sourceLi = string.Empty;
                    switch (itemModel.Key)
                    {
                        case "INQ":
                            sourceLi = "Lantetix";
                            break;
                        case "CTY":
                            sourceLi = "Clarity";
                            break;
                        case "SNP":
                            sourceLi = "S&P";
                            break;
                        case "MRS":
                            sourceLi = "MorningStar";
                            break;
                        default:
                            break;
                    }

                    nameTextBlock.Text = sourceLi ?? "";

                    Grid.SetColumn(nameTextBlock, 0);
                    Grid.SetRow(nameTextBlock, this.indexLine);
                    grid.Children.Add(nameTextBlock);

                    // A cell is added only for markets present in the list, so a missing market
                    // leaves the cell empty rather than holding an empty TextBlock.
                    foreach (string market in itemModel.Value)
                    {
                        switch (market)
                        {
                            case "IND":
                                indTextBlock.Text = "●";
                                Grid.SetColumn(indTextBlock, 1);
                                Grid.SetRow(indTextBlock, this.indexLine);
                                grid.Children.Add(indTextBlock);
                                break;
                            case "BNK":
                                bnkTextBlock.Text = "●";
                                Grid.SetColumn(bnkTextBlock, 2);
                                Grid.SetRow(bnkTextBlock, this.indexLine);
                                grid.Children.Add(bnkTextBlock);
                                break;
                            case "INS":
                                insTextBlock.Text = "●";
                                Grid.SetColumn(insTextBlock, 3);
                                Grid.SetRow(insTextBlock, this.indexLine);
                                grid.Children.Add(insTextBlock);
                                break;
                            default:
                                break;
                        }
                    }
                }
            }
            else
            {
                // With no models, one row holds a message spanning all five columns.
                this.AddLine();

                TextBlock nameTextBlock = new TextBlock();
                nameTextBlock.Style = (Style)this.Resources["TooltipNameStyle"];
                nameTextBlock.Text = "No source and template available";
                Grid.SetColumnSpan(nameTextBlock, 5);
                Grid.SetColumn(nameTextBlock, 0);
                Grid.SetRow(nameTextBlock, this.indexLine);
                grid.Children.Add(nameTextBlock);
            }
        }

        /// <summary>
        /// Advances indexLine, places a 300-wide gray horizontal line in that new row across all
        /// five columns, then adds the row definition that row needs. Callers place their cells in
        /// the same row afterwards, so the line shares the row with the content.
        /// </summary>
        public void AddLine()
        {
            this.indexLine++;

            Line myLine = new Line();
            myLine.StrokeThickness = 1;
            myLine.X2 = 300;
            myLine.Stroke = System.Windows.Media.Brushes.Gray;

            Grid.SetColumnSpan(myLine, 5);
            Grid.SetRow(myLine, this.indexLine);
            grid.Children.Add(myLine);
            grid.RowDefinitions.Add(new RowDefinition());
        }
    }
}
