using System.Windows;
using System.Windows.Controls;
using Common;

namespace PlaceBlockGroup
{
    /// <summary>
    /// The extra pay items placed with the center, upstream and downstream cells (the placing form reads the three
    /// lists when it places): each list takes pay items picked from the pay-item database, and drops the selected one or
    /// all of them.
    /// </summary>
    public partial class AdditionalPayItems : UserControl
    {
        public AdditionalPayItems()
        {
            InitializeComponent();
        }

        /// <summary>The list a menu item's Tag names: 0 center, 1 upstream, 2 downstream.</summary>
        private ListView ListOf(object sender)
        {
            switch (System.Convert.ToInt32(((FrameworkElement)sender).Tag))
            {
                case 1: return payItemsListView1;
                case 2: return payItemsListView2;
                default: return payItemsListView;
            }
        }

        /// <summary>Adds the pay item picked in the pay-item database window (nothing when it is cancelled or no
        /// database is found).</summary>
        private void AppendPayItem_Click(object sender, RoutedEventArgs e)
        {
            PayitemDatabase pid = PayItemDBUtility.InitializePayItemDatabase();
            if (pid == null)
                return;
            var window = new PlaceBlockGroupPayItemDatabaseWindow(pid);
            window.ShowDialog();
            if ((window.DialogResult ?? false) && window.SelectedBlock != null)
                AddPayItem(ListOf(sender), window.SelectedBlock);
        }

        private void RemovePayItem_Click(object sender, RoutedEventArgs e)
        {
            ListView list = ListOf(sender);
            if (list.SelectedItem != null)
                list.Items.Remove(list.SelectedItem);
        }

        private void ClearPayItems_Click(object sender, RoutedEventArgs e)
        {
            ListOf(sender).Items.Clear();
        }

        /// <summary>Adds the pay item's block to the list unless it is there already.</summary>
        public static void AddPayItem(ListView list, Block block)
        {
            if (!list.Items.Contains(block))
                list.Items.Add(block);
        }
    }
}
