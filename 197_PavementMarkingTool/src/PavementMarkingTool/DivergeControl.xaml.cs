using System;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using static PavementMarkingTool.mainuserform;

namespace PavementMarkingTool
{
    /// <summary>
    /// The Diverge panel: the chevron pay item (from its history or the pay-item window), its
    /// additional pay items, the distance between stripes, the chevron type and placement method,
    /// which the window state saves and opens.
    /// </summary>
    public partial class DivergeControl : UserControl
    {
        public DivergeControl()
        {
            this.InitializeComponent();

            this.additionalPayItems.Header = "Additional Pay Items";
            this.additionalPayItems.ExtraPayItems = new ObservableCollection<PavementMarking>();

            UpdateChevronDropdown(null);
        }

        /// <summary>The pay items added to the chevrons besides the chevron's own.</summary>
        public ObservableCollection<PavementMarking> ExtraPayItems
        {
            get => this.additionalPayItems.ExtraPayItems;
            set => this.additionalPayItems.ExtraPayItems = value;
        }

        /// <summary>
        /// Fills the drop-down with a blank entry and the chevron history; selects the given
        /// marking (by its display text), else the blank entry.
        /// </summary>
        private void UpdateChevronDropdown(PavementMarking selectedPM)
        {
            this.ComboBoxChevronStripe.Items.Clear();
            this.ComboBoxChevronStripe.Items.Add(new PavementMarking { PayitemDisplay = "" });
            if (Program.settings?.ChevronPayItemHistory != null)
            {
                foreach (PavementMarking payItem in Program.settings.ChevronPayItemHistory)
                    this.ComboBoxChevronStripe.Items.Add(payItem);
            }

            int index = selectedPM == null ? -1 : this.ComboBoxChevronStripe.Items.Cast<PavementMarking>()
                .ToList().FindIndex(p => p.PayitemDisplay == selectedPM.PayitemDisplay);
            this.ComboBoxChevronStripe.SelectedIndex = index < 0 ? 0 : index;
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
                    var chevronPM = new PavementMarking(window.SelectedPayItem2);
                    mainuserform.AddPavementMarkingHistory(HistoryType.chevron, chevronPM);
                    Program.settings.SaveSettings();
                    Program.settings.LoadSettings();
                    UpdateChevronDropdown(chevronPM);
                }
            }
            catch (Exception ex)
            {
                Program.LogEx(ex);
            }
        }
    }
}
