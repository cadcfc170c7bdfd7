// The placement options panel PlaceSignalForm hosts, written from the panel's calls
// (Reset, PayItemType, AdditionalSignalPayItems, Initialize(pattern)) and the settings the placement tools read: type,
// cell (and a mast arm's dimensions from the cell mapping), category, pay item, quantity factor, extra length, rotation,
// alignment; the additional pay items are appended from the pay-item database as EditSignal appends them.
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using Common;

namespace Signals.Forms
{
    public partial class PlaceSignal : UserControl
    {
        /// <summary>
        /// The Type list is filled before Reset, and nothing is selected yet, so the pay item type
        /// and cell list stay empty until the user or Initialize picks a type.
        /// </summary>
        public PlaceSignal()
        {
            InitializeComponent();
            // PayItemType converts the selected string back through Constants.GetPayItemType, so
            // this list must hold the strings that method understands.
            Type.ItemsSource = Constants.PayItemTypes;
            // Reset selects the stored alignment name and binds a fresh, empty additional pay item
            // list.
            Reset();
        }

        /// <summary>
        /// The list view is bound to this list object. Reset and Initialize replace the list rather
        /// than clearing it, so each must rebind the view. The add and remove handlers change the
        /// list in place and call Items.Refresh, because a List&lt;T&gt; raises no change
        /// notifications.
        /// </summary>
        public List<SignalPayItem> AdditionalSignalPayItems { get; private set; } = new List<SignalPayItem>();

        public PayItemType PayItemType
        {
            // With nothing selected, the cast gives null, and GetPayItemType decides what that
            // maps to. Type_SelectionChanged treats PayItemType.Invalid as "no cell list".
            get { return Constants.GetPayItemType(Type.SelectedItem as string); }
        }

        /// <summary>
        /// Reloads the alignment names and clears the additional pay items.
        /// </summary>
        public void Reset()
        {
            // The alignment list is reloaded on every Reset, so names added since the last call
            // appear.
            Alignment.ItemsSource = AlignmentUtility.AlignmentNames;
            // Setting the selection raises Alignment_SelectionChanged, which writes the selected
            // value back to AlignmentName.
            Alignment.SelectedItem = Properties.Settings.Default.AlignmentName;
            AdditionalSignalPayItems = new List<SignalPayItem>();
            payItemsListView.ItemsSource = AdditionalSignalPayItems;
        }

        /// <summary>
        /// Fills the panel (and so the settings) from a saved pattern: its first pay item is the primary one, the others
        /// the additional ones.
        /// </summary>
        public void Initialize(SignalPattern pattern)
        {
            // Changing the type raises Type_SelectionChanged, which loads that type's cells and
            // clears CellName. The cell lookup and CellName write below must therefore come after
            // this line.
            Type.SelectedItem = pattern.PayItemType;
            // The ?. covers a null cell list (an Invalid type). Find gives null when no cell has
            // the pattern's name; then Cell_SelectionChanged returns early and the arm dimensions
            // keep their old values.
            Cell.SelectedItem = (Cell.ItemsSource as List<SignalCell>)?.Find(c => c.Name == pattern.CellName);
            // Written directly because the type change above cleared it, and a cell that was not
            // found would leave it empty.
            Properties.Settings.Default.CellName = pattern.CellName;
            // Each Text assignment raises Field_TextChanged, which copies every field into the
            // settings, not only the one that changed.
            Category.Text = pattern.Category;
            Subcategory.Text = pattern.SubCategory;
            RotationAngle.Text = pattern.RotationAngle.ToString();
            // The panel has no field for the rotation between arms, so it goes straight to the
            // setting.
            Properties.Settings.Default.RotationBetweenArms = pattern.RotationBetweenArms;
            Alignment.SelectedItem = pattern.Alignment;
            // Written directly as well, in case the name is not in the alignment list and the
            // selection does not take it.
            Properties.Settings.Default.AlignmentName = pattern.Alignment;
            // A pattern with no pay items leaves the primary pay item fields as they were.
            if (pattern.PayItems.Count > 0)
            {
                PayItemId.Text = pattern.PayItems[0].PayItemNumber;
                PayItemDescription.Text = pattern.PayItems[0].PayItemDescription;
                QuantityFactor.Text = pattern.PayItems[0].QuantityFactor.ToString();
                ExtraLength.Text = pattern.PayItems[0].ExtraLength.ToString();
            }
            AdditionalSignalPayItems = new List<SignalPayItem>();
            // Starting at 1 skips the primary item. For a pattern with three pay items, items 1
            // and 2 become the additional ones.
            for (int i = 1; i < pattern.PayItems.Count; i++)
                AdditionalSignalPayItems.Add(pattern.PayItems[i]);
            payItemsListView.ItemsSource = AdditionalSignalPayItems;
        }

        private void Type_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            PayItemType type = PayItemType;
            // The type is stored as its int value; the PayItemType setting defaults to -1.
            Properties.Settings.Default.PayItemType = (int)type;
            // An Invalid type gives no cell list at all, rather than an empty one.
            Cell.ItemsSource = type == PayItemType.Invalid ? null : SignalCellMapping.Instance.GetSignalCells(type);
            // A cell name from the previous type's list no longer applies. Cell_SelectionChanged
            // sets it again when a cell is picked.
            Properties.Settings.Default.CellName = string.Empty;
        }

        private void Cell_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            SignalCell cell = Cell.SelectedItem as SignalCell;
            // Replacing the cell list clears the selection and raises this event with null. The
            // early return keeps the previous dimension settings.
            if (cell == null)
                return;
            // The cell's name and its dimension values are copied as they are, into settings typed
            // as strings.
            Properties.Settings.Default.CellName = cell.Name;
            Properties.Settings.Default.PipeRadius = cell.PipeRadius;
            Properties.Settings.Default.ArmLengthX = cell.ArmLengthX;
            Properties.Settings.Default.ArmLengthY = cell.ArmLengthY;
            Properties.Settings.Default.ColWidth = cell.ColWidth;
            Properties.Settings.Default.ArmRadiusX = cell.ArmRadiusX;
            Properties.Settings.Default.ArmRadiusY = cell.ArmRadiusY;
        }

        private void Field_TextChanged(object sender, TextChangedEventArgs e)
        {
            // TextChanged can fire while the XAML is still loading, before the other text boxes
            // are assigned. Until the control is initialized, nothing is copied.
            if (!IsInitialized)
                return;
            Properties.Settings.Default.Category = Category.Text;
            Properties.Settings.Default.Subcategory = Subcategory.Text;
            Properties.Settings.Default.PayItemId = PayItemId.Text;
            Properties.Settings.Default.PayItemDescription = PayItemDescription.Text;
            // Only a positive whole number is stored. "3" stores 3, while "0", "-2", "1.5" or an
            // empty field leave the previous factor in place.
            if (Int32.TryParse(QuantityFactor.Text, out int qt) && qt > 0)
                Properties.Settings.Default.QuantityFactor = qt;
            // Any parsable number is taken, including a negative one. Unparsable text keeps the
            // previous value.
            if (Double.TryParse(ExtraLength.Text, out double length))
                Properties.Settings.Default.ExtraLength = length;
            if (Double.TryParse(RotationAngle.Text, out double angle))
                Properties.Settings.Default.RotationAngle = angle;
        }

        private void Alignment_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // When there is no selection, or it is not a string, the setting becomes empty rather
            // than null.
            Properties.Settings.Default.AlignmentName = Alignment.SelectedValue as string ?? string.Empty;
        }

        private void RemovePayItem_Click(object sender, RoutedEventArgs e)
        {
            // SelectedIndex is -1 when nothing is selected.
            int index = payItemsListView.SelectedIndex;
            if (index < 0)
                return;
            // The view is bound directly to this list, so the selected index addresses the same
            // item in it.
            AdditionalSignalPayItems.RemoveAt(index);
            payItemsListView.Items.Refresh();
        }

        private void AppendPayItem_Click(object sender, RoutedEventArgs e)
        {
            // The "signal" argument is the selection type the pay item window is opened with.
            PayItemDatabaseWindow dlg = new PayItemDatabaseWindow("signal");
            dlg.ShowDialog();
            // DialogResult is nullable; GetValueOrDefault treats null (closed without a result) as
            // cancelled.
            if (dlg.DialogResult.GetValueOrDefault() && dlg.SelectedPayItem2 != null)
            {
                // A pay item from the database starts with a quantity factor of 1 and no extra
                // length. These values can come back different through Initialize from a saved
                // pattern.
                AdditionalSignalPayItems.Add(new SignalPayItem
                {
                    PayItemNumber = dlg.SelectedPayItem2.attributes.Id,
                    PayItemDescription = dlg.SelectedPayItem2.attributes.Description,
                    QuantityFactor = 1,
                    ExtraLength = 0.0
                });
                payItemsListView.Items.Refresh();
            }
        }
    }
}
