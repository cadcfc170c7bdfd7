/*
 * A WPF user control that holds a bindable list of extra pay items, shown in SepPayItemsListView.
 * The user adds an item by picking it from a modal pay-item database dialog, removes the selected
 * row, or clears the whole list. ExtraPayItems starts as null and is created on the first add. The
 * remove handler indexes the collection by the list view's selected row.
 */
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;

namespace PavementMarkingTool
{
    public partial class AdditionalPayItemsControl : UserControl
    {
        /// <summary>
        /// Binds two-way by default and starts true, so a bound source both sets and receives the
        /// expanded state.
        /// </summary>
        public static readonly DependencyProperty IsExpandedProperty = DependencyProperty.Register(
            "IsExpanded", typeof(bool), typeof(AdditionalPayItemsControl), new FrameworkPropertyMetadata(true, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));
        public bool IsExpanded
        {
            get { return ((bool)(this.GetValue(AdditionalPayItemsControl.IsExpandedProperty))); }
            set { this.SetValue(AdditionalPayItemsControl.IsExpandedProperty, value); }
        }

        public static readonly DependencyProperty HeaderProperty = DependencyProperty.Register(
            "Header", typeof(string), typeof(AdditionalPayItemsControl), new PropertyMetadata(
                ("Additional Pay Items"), null, null));
        public string Header
        {
            get { return ((string)(this.GetValue(AdditionalPayItemsControl.HeaderProperty))); }
            set { this.SetValue(AdditionalPayItemsControl.HeaderProperty, value); }
        }

        /// <summary>
        /// No default collection is set; the add handler creates one on demand, and the clear
        /// handler assigns a fresh one.
        /// </summary>
        public static readonly DependencyProperty ExtraPayItemsProperty = DependencyProperty.Register(
            "ExtraPayItems", typeof(ObservableCollection<PavementMarking>), typeof(AdditionalPayItemsControl), new PropertyMetadata(
                null, null, null));
        public ObservableCollection<PavementMarking> ExtraPayItems
        {
            get { return ((ObservableCollection<PavementMarking>)(this.GetValue(AdditionalPayItemsControl.ExtraPayItemsProperty))); }
            set { this.SetValue(AdditionalPayItemsControl.ExtraPayItemsProperty, value); }
        }

        public AdditionalPayItemsControl()
        {
            InitializeComponent();
        }

        private void AppendPayItem_Click(object sender, RoutedEventArgs e)
        {


            // Created here so the Add below never runs on a null collection.
            if (ExtraPayItems == null)
            {
                ExtraPayItems = new ObservableCollection<PavementMarking>();
            }

            PayItemDatabaseWindow db = new PayItemDatabaseWindow();
            // The dialog is owned by and centered on the main window; ShowDialog blocks until it
            // closes.
            db.Owner = Application.Current.MainWindow;
            db.WindowStartupLocation = WindowStartupLocation.CenterOwner;
            db.ShowDialog();
            // DialogResult is nullable, and a null result counts as a cancel, so nothing is added.
            if (db.DialogResult.GetValueOrDefault())
            {
                // The display text joins the id and the item's own Description with a dash, for
                // example id A1 and description Stripe give "A1-Stripe". The Description field
                // below comes from attributes.Description instead.
                string displayName = db.SelectedPayItem2.attributes.Id + "-" + db.SelectedPayItem2.Description;
                PavementMarking pm = new PavementMarking
                {
                    PayitemDisplay = displayName,
                    Id = db.SelectedPayItem2.attributes.Id,
                    Description = db.SelectedPayItem2.attributes.Description,
                    PavementPayItem = db.SelectedPayItem2

                };

                ExtraPayItems.Add(pm);
            }
        }

        private void RemovePayItem_Click(object sender, RoutedEventArgs e)
        {
            if (!IsInitialized)
                return;

            if (this.ExtraPayItems == null) return;

            if (this.ExtraPayItems.Count < 1) return;

            // SelectedIndex is -1 when no row is selected, so the user is told to pick one.
            if (SepPayItemsListView.SelectedIndex == -1)
            {
                Active.InfoMessage("Please select a pay item to remove.");
                return;
            }            

            // The list view's row index is used directly on ExtraPayItems, so the rows must appear
            // in the same order as the collection.
            int index = SepPayItemsListView.SelectedIndex;
            this.ExtraPayItems.RemoveAt(index);
        }

        private void ClearPayItem_Click(object sender, RoutedEventArgs e)
        {
            // Assigns a new empty collection instead of clearing the old one, so anything still
            // holding the previous collection keeps its items.
            ExtraPayItems = new ObservableCollection<PavementMarking>();
        }
    }
}
