using System;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using Bentley.Interop.MicroStationDGN;
using Application = System.Windows.Application;
using static PavementMarkingTool.mainuserform;

namespace PavementMarkingTool
{
    /// <summary>
    /// The Separation panel: the separator pay item (from its history or the pay-item window),
    /// its additional pay items, the spacing and angle of the stripes, and Draw Stripes, which
    /// starts the two-element locate (SeparationCommand) that hands on to SeparationPlacement.
    /// The values are kept in the user settings SeparationPlacement reads.
    /// </summary>
    public partial class SeparationControl : UserControl
    {
        public SeparationControl()
        {
            this.InitializeComponent();

            this.additionalPayItems.Header = "Additional Pay Items";
            this.additionalPayItems.ExtraPayItems = new ObservableCollection<PavementMarking>();

            this.TextBoxDistanceBetweenStripes.Text = Properties.Settings.Default.userSeparationSpacing;
            this.TextBoxStripeAngle.Text = Properties.Settings.Default.userSeparationAngle;
            this.ComboBoxStripeType.Text = Properties.Settings.Default.userSeparationType;
            this.LabelStartPointValue.Text = Properties.Settings.Default.userSeparationStartPoint;
            this.LabelEndPointValue.Text = Properties.Settings.Default.userSeparationEndPoint;

            UpdateSeparatorDropdown(null);
        }

        /// <summary>The pay items added to every separation stripe besides the separator's.</summary>
        public ObservableCollection<PavementMarking> ExtraPayItems
        {
            get => this.additionalPayItems.ExtraPayItems;
            set => this.additionalPayItems.ExtraPayItems = value;
        }

        /// <summary>
        /// Fills the drop-down with a blank entry and the separator history; selects the given
        /// marking (by its display text), else the blank entry.
        /// </summary>
        private void UpdateSeparatorDropdown(PavementMarking selectedPM)
        {
            this.ComboBoxSeperatorStripe.Items.Clear();
            this.ComboBoxSeperatorStripe.Items.Add(new PavementMarking { PayitemDisplay = "" });
            if (Program.settings?.SeperatorPayItemHistory != null)
            {
                foreach (PavementMarking payItem in Program.settings.SeperatorPayItemHistory)
                    this.ComboBoxSeperatorStripe.Items.Add(payItem);
            }

            int index = selectedPM == null ? -1 : this.ComboBoxSeperatorStripe.Items.Cast<PavementMarking>()
                .ToList().FindIndex(p => p.PayitemDisplay == selectedPM.PayitemDisplay);
            this.ComboBoxSeperatorStripe.SelectedIndex = index < 0 ? 0 : index;
        }

        private void ButtonSelectPayItem_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                PayItemDatabaseWindow window = new PayItemDatabaseWindow();
                window.Owner = Application.Current.MainWindow;
                window.WindowStartupLocation = WindowStartupLocation.CenterOwner;
                window.ShowDialog();

                if (window.DialogResult == true)
                {
                    var separatorPM = new PavementMarking(window.SelectedPayItem2);
                    mainuserform.AddPavementMarkingHistory(HistoryType.seperator, separatorPM);
                    Program.settings.SaveSettings();
                    Program.settings.LoadSettings();
                    UpdateSeparatorDropdown(separatorPM);
                }
            }
            catch (Exception ex)
            {
                Program.LogEx(ex);
            }
        }

        /// <summary>The chosen separator is the inside stripe the placed stripes carry (none for the blank entry).</summary>
        private void ComboBoxSeperatorStripe_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            PavementMarking selected = this.ComboBoxSeperatorStripe.SelectedItem as PavementMarking;
            Program.iStripe = selected == null || string.IsNullOrEmpty(selected.PayitemDisplay) ? null : selected;
        }

        private void TextBoxDistanceBetweenStripes_TextChanged(object sender, TextChangedEventArgs e)
        {
            Properties.Settings.Default.userSeparationSpacing = this.TextBoxDistanceBetweenStripes.Text;
        }

        private void TextBoxStripeAngle_TextChanged(object sender, TextChangedEventArgs e)
        {
            Properties.Settings.Default.userSeparationAngle = this.TextBoxStripeAngle.Text;
        }

        private void ComboBoxStripeType_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (this.ComboBoxStripeType.SelectedItem is ComboBoxItem item)
                Properties.Settings.Default.userSeparationType = item.Content.ToString();
        }

        /// <summary>
        /// Needs a separator pay item; the additional pay items go with it. Starts the locate of
        /// the two elements the stripes are drawn between.
        /// </summary>
        private void ButtonDrawStripes_Click(object sender, RoutedEventArgs e)
        {
            if (Program.iStripe == null)
            {
                Active.InfoMessage("Select a separator pay item first.");
                return;
            }
            Program.iStripes = this.ExtraPayItems.ToList();
            Program.microstation.CommandState.StartLocate(new SeparationCommand());
        }
    }
}
