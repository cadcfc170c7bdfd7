/*
 * Backs a WPF panel that shows and edits one signal element: its read-only type fields, notes,
 * remarks, pay items and alignment. The signal is looked up once, from the element selected in
 * Draw.EditSignal when the control is created, and each handler writes straight back to that
 * SignalItemType. Pay item edits reassign the list's ItemsSource from GetPayItems and, for
 * removal, appending and quantity changes, rebuild the label. The theme comes from merged resource
 * dictionaries: one chosen from the host application's preference in the constructor, plus a dark
 * one added on load when Windows is in dark mode.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using Signals.Draw;

using Bentley.RalmeNo.GeometryModel.SDK;
using Common;
using Common.Drawing;

namespace Signals.Forms
{
    public partial class EditSignal : UserControl
    {
        /// <summary>
        /// Initialized before the constructor body runs, so Draw.EditSignal.SelectedElement must
        /// already hold the element to edit; the property is never reassigned, so later selections
        /// are not picked up.
        /// </summary>
        internal SignalItemType SignalItemType { get; } = SignalItemType.GetSignal(Draw.EditSignal.SelectedElement);

        public EditSignal()
        {
            InitializeComponent();
            setFormTheme();

            Type.Content = SignalItemType.Type;
            Category.Content = SignalItemType.Category;
            Subcategory.Content = SignalItemType.SubCategory;
            AssemblyName.Content = SignalItemType.AssemblyName;

            // Notes and Remarks
            ConstructionRemarks.Text = SignalItemType.ConstructionRemarks;
            DesignNotes.Text = SignalItemType.DesignNotes;

            // Pay Items
            payItemsListView.ItemsSource = SignalItemType.GetPayItems();

            // Align With
            Alignment.ItemsSource = AlignmentUtility.AlignmentNames;
            List<String> names = Alignment.ItemsSource as List<String>;
            // FindIndex returns -1 when the stored alignment is not in the list, which leaves the
            // combo box with no selection.
            Alignment.SelectedIndex = names.FindIndex(x => x.Equals(SignalItemType.Alignment));
        }

        public void setFormTheme()
        {
            try
            {
                Resources.MergedDictionaries.Clear();

                object theme = Program.Microstation.GetCExpressionValue("userPrefsP->flags.useDarkTheme", null);
                // The host reports its dark-theme preference as a number; 0 selects the light
                // dictionary and any other value the dark one.
                String uri = ((int)theme == 0) ? 
                    "pack://application:,,,/Signals;component/Forms/ThemeLightMS.xaml"
                    : "pack://application:,,,/Signals;component/Forms/ThemeDark.xaml";
                ResourceDictionary rd = new ResourceDictionary
                {
                    Source = new Uri(uri, UriKind.Absolute)
                };

                Resources.MergedDictionaries.Add(rd);
            }
            catch (Exception ex)
            {
                // Any failure, including the cast of the preference value, is only logged; since
                // the clear ran first, the control may be left with no merged theme.
                LogUtility.LogEx(ex);
            }
        }

        private void EditSignal_Loaded(object sender, RoutedEventArgs e)
        {
            // Runs after the constructor, so this dark dictionary is appended after the one chosen
            // there, and in WPF the later merged dictionary wins for duplicate keys.
            if (ThemeUtility.IsWindowsInDarkMode())
            {
                Resources.MergedDictionaries.Add(new ResourceDictionary
                {
                    Source = new Uri("pack://application:,,,/Signals;component/Forms/ThemeDark.xaml", UriKind.Absolute)
                });
            }
        }

        private void DesignNotes_TextChanged(object sender, TextChangedEventArgs e)
        {
            // Each keystroke writes the full text straight to the signal.
            SignalItemType.DesignNotes = DesignNotes.Text;
        }

        private void ConstructionRemarks_TextChanged(object sender, TextChangedEventArgs e)
        {
            SignalItemType.ConstructionRemarks = ConstructionRemarks.Text;
        }

        //RemovePayItem
        private void RemovePayItem_Click(object sender, RoutedEventArgs e)
        {
            var index = payItemsListView.SelectedIndex;

            // Index 0 is refused so the first pay item stays; the user gets an error and nothing
            // changes.
            if (index == 0)
            {
                var result = System.Windows.MessageBox.Show("You may not remove the first PayItem", "Error", MessageBoxButton.OK, MessageBoxImage.Hand);
            }
            else
            {
                SignalItemType.RemovePayItem(index);
                // ItemsSource is reassigned so the list shows the pay items after the removal,
                // then the label is rebuilt to match.
                payItemsListView.ItemsSource = SignalItemType.GetPayItems();
                LabelUtility.RecreateLabel(SignalItemType);
            }
        }

        private bool IsDuplicatePayItemNumber(string payItemNumber)
        {
            foreach(var item in payItemsListView.Items)
            {
                SignalPayItem signalPayItem = item as SignalPayItem;
                if (string.Equals(signalPayItem.PayItemNumber, payItemNumber))
                    return true;
            }
            return false;
        }

        //AppendPayItem_Click
        private void AppendPayItem_Click(object sender, RoutedEventArgs e)
        {
            PayItemDatabaseWindow dlg = new PayItemDatabaseWindow("signal");
            dlg.ShowDialog();

            // DialogResult is nullable; GetValueOrDefault treats a dialog closed without a result
            // as cancelled.
            if (dlg.DialogResult.GetValueOrDefault())
            {
                if (IsDuplicatePayItemNumber(dlg.SelectedPayItem2.attributes.Id))
                {
                    // A duplicate number is kept only if the user answers Yes; No returns without
                    // appending.
                    if (System.Windows.Forms.DialogResult.No == System.Windows.Forms.MessageBox.Show(string.Format("PayItem Number {0} already exists for this signal.  Continue?", dlg.SelectedPayItem2.attributes.Id), "Append Pay Item", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question))
                        return;
                }

                // The new pay item takes the chosen item's Id and Description, with the literal
                // values 1 and 0.0 as its last two arguments.
                SignalItemType.AppendPayItem(dlg.SelectedPayItem2.attributes.Id, dlg.SelectedPayItem2.attributes.Description, 1, 0.0);
                payItemsListView.ItemsSource = SignalItemType.GetPayItems();
                LabelUtility.RecreateLabel(SignalItemType);
            }
        }

        private void Alignment_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            SignalItemType.Alignment = Alignment.SelectedValue as string;
        }

        /// <summary>
        /// Callback handed to the alignment selection tool; it stores the picked alignment's name,
        /// then moves the combo box to match, which can in turn raise Alignment_SelectionChanged.
        /// </summary>
        private void OnAlignmentSelected(Alignment alignment)
        {
            SignalItemType.Alignment = alignment.Name;

            List<String> names = Alignment.ItemsSource as List<String>;
            Alignment.SelectedIndex = names.FindIndex(x => x.Equals(SignalItemType.Alignment));
        }

        private void ImageAlignment_MouseDown(object sender, MouseButtonEventArgs e)
        {
            // The interactive selection tool starts only when the combo box holds at least one
            // alignment name; otherwise the user gets a message.
            if(Alignment.Items.Count > 0)
                Draw.SelectAlignment.InstallNewInstance(OnAlignmentSelected);
            else
            {
                System.Windows.MessageBox.Show("Select a Type before choosing an alignment.");
            }
        }

        // TextBox field validation
        private void QuantityFactor_LostFocus(object sender, RoutedEventArgs e)
        {
            TextBox tempTextBox = sender as TextBox;
            if(tempTextBox == null)
                return;

            // Text that is not an integer is ignored without a message and the stored value stays
            // as it was.
            if (Int32.TryParse(tempTextBox.Text, out int qt))
            {
                // Is valid.
                if (qt <= 0)
                {
                    var result = System.Windows.MessageBox.Show(String.Format("Quantity Factor must be an integer greater than zero"), "Error", MessageBoxButton.OK, MessageBoxImage.Hand);
                }
                else
                {
                    // The value goes to the selected row; for example, typing 3 with the second
                    // row selected calls SetPayItemQuantityFactor(1, 3) and then rebuilds the
                    // label.
                    int index = payItemsListView.SelectedIndex;
                    if(index == -1)
                    {
                        var result = System.Windows.MessageBox.Show(String.Format("Row not selected"), "Error", MessageBoxButton.OK, MessageBoxImage.Hand);
                    }
                    else
                    {
                        SignalItemType.SetPayItemQuantityFactor(index, qt);
                        payItemsListView.ItemsSource = SignalItemType.GetPayItems();
                        LabelUtility.RecreateLabel(SignalItemType);
                    }
                }
            }
        }

        // TextBox field validation
        private void ExtraLengthLength_LostFocus(object sender, RoutedEventArgs e)
        {
            TextBox tempTextBox = sender as TextBox;
            if (tempTextBox == null)
                return;

            // Same checks as the quantity factor but for a double: non-numeric text is ignored and
            // 0 or negatives are rejected.
            if (Double.TryParse(tempTextBox.Text, out double length))
            {
                // Is valid.
                if (length <= 0)
                {
                    var result = System.Windows.MessageBox.Show(String.Format("Length must be an value greater than zero"), "Error", MessageBoxButton.OK, MessageBoxImage.Hand);
                }
                else
                {
                    int index = payItemsListView.SelectedIndex;
                    if (index == -1)
                    {
                        var result = System.Windows.MessageBox.Show(String.Format("Row not selected"), "Error", MessageBoxButton.OK, MessageBoxImage.Hand);
                    }
                    else
                    {
                        SignalItemType.SetExtraLength(index, length);
                        // Only the list is rebound here; the label is not recreated after an extra
                        // length change.
                        payItemsListView.ItemsSource = SignalItemType.GetPayItems();
                    }
                }
            }
        }
    }
}
