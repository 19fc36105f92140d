using System;
using System.Reflection;
using System.Windows;
using System.Windows.Controls;
using Lantetix.Excel.Functions.Model.UserLists;
using MiriNia;
using log4net;
using Microsoft.Office.Interop.Excel;
using Lantetix.Excel.Functions.Utils;
using System.Linq;
using System.Windows.Input;

namespace Lantetix.Excel.Functions.View
{
    /// <summary>
    /// Interaction logic for UserList.xaml
    /// </summary>
    public partial class UserList : UserControl
    {
        private static readonly ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
        public UserList()
        {
            InitializeComponent();
        }

        private void UserListGrid_SizeChanged(object sender, SizeChangedEventArgs e)
        {
            // Leaves 30 units for the scrollbar and borders so the single column fills the rest of
            // the grid.
            CompanyColumn.Width = ((Grid)sender).ActualWidth - 30;
        }


        /// <summary>
        /// Null responses or null data leave the current list unchanged rather than clearing it.
        /// </summary>
        public void LoadData(GetUserListsResponse response)
        {
            if (response == null || response.Data == null)
                return;
            // Only the node of each item is shown, so SelectedItem is a UserListDto.
            listDataSource.ItemsSource = response.Data.Select(d => d.Node);
        }

        private void ListViewItem_MouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            DownloadActiveContent();
        }

        private void OnButtonClickApply(object sender, RoutedEventArgs e)
        {
            DownloadActiveContent();
        }

        private void ListDataSource_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // Apply stays hidden until a list is chosen, so a click on it always has a selection.
            buttonApply.Visibility = Visibility.Visible;
        }

        private void DownloadActiveContent()
        {
            try
            {
                // A double click on empty space can leave this null; the catch below reports the
                // resulting exception.
                UserListDto selectedValue = (UserListDto)listDataSource.SelectedItem;
                Range currentCell = FunctionsAddin.GetActiveCell();

                var serviceProxy = new ServerService();
                var userlist = serviceProxy.GetUserList(selectedValue.Id);

                var fisrtRow = currentCell.Row;
                var fisrtCol = currentCell.Column;

                // Company codes are written downwards from the active cell, one per row,
                // overwriting whatever is there.
                for (int i = 0; i < userlist.Attributes.List.Count; i++)
                {
                    currentCell.Offset[i, 0].Value2 = userlist.Attributes.List.ElementAt(i).CompanyCode;
                }
            }
            catch (Exception ex)
            {
                RunUtils.ShowErrorMessage(ex.Message);
                log.Error(ex);
            }
        }
    }
}
