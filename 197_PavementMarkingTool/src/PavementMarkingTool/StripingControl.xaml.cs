/*
 * Builds six stripe slots from parallel arrays, so each slot's drop-down, spacing box, extra-item
 * list and tick box share one index. Each drop-down is filled from its slot's saved history.
 * Picking from the pay-item window adds to that history, saves and reloads the settings, then
 * refills the drop-down. Draw Stripes checks the required slots, then copies the chosen markings,
 * extra items and parsed spacings into Program and StripeUtility. Only after that does it start
 * the command with the main form's alignment, if there is one.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using Application = System.Windows.Application;
using static PavementMarkingTool.mainuserform;

namespace PavementMarkingTool
{
    /// <summary>
    /// The Striping panel: up to six stripes (stripe 1 always, stripes 2 to 6 when ticked), each
    /// with its pay item (from its history or the pay-item window), its spacing and its additional
    /// pay items; the striping method; the picked element and its end points. Draw Stripes hands
    /// the stripes to Program (Stripe00–05, StripingControlList0–5) and the method and spacings to
    /// StripeUtility, which starts the method's command.
    /// </summary>
    public partial class StripingControl : UserControl
    {
        /// <summary>
        /// Index i in each of these arrays is stripe i + 1, and every loop and History relies on
        /// that shared order.
        /// </summary>
        private readonly ComboBox[] stripeCombos;
        private readonly TextBox[] spacingBoxes;
        private readonly AdditionalPayItemsControl[] extraControls;
        private readonly CheckBox[] stripeChecks;

        /// <summary>A pay item number given here is chosen for stripe 1 when its history holds it.</summary>
        public StripingControl(string payItemNumber)
        {
            this.InitializeComponent();

            stripeCombos = new[] { ComboBoxStripe00, ComboBoxStripe01, ComboBoxStripe02, ComboBoxStripe03, ComboBoxStripe04, ComboBoxStripe05 };
            spacingBoxes = new[] { tbStripeSpacing00, tbStripeSpacing01, tbStripeSpacing02, tbStripeSpacing03, tbStripeSpacing04, tbStripeSpacing05 };
            extraControls = new[] { APC00, APC01, APC02, APC03, APC04, APC05 };
            // Slot 0 has no tick box, so its entry is null and every read of this array is guarded
            // by i > 0.
            stripeChecks = new[] { null, CheckBoxStripe01, CheckBoxStripe02, CheckBoxStripe03, CheckBoxStripe04, CheckBoxStripe05 };

            for (int i = 0; i < 6; i++)
            {
                extraControls[i].Header = "Additional Pay Items Stripe " + (i + 1);
                extraControls[i].IsExpanded = false;
                // Each slot starts with its own empty collection. ExtraPayItems1–6 and Draw
                // Stripes read these same instances.
                extraControls[i].ExtraPayItems = new ObservableCollection<PavementMarking>();
                // Passing null selects the blank first entry.
                UpdateStripeDropdown(i, null);
            }

            ComboStripingMethod.Text = StripeUtility.StripingMethod;

            if (!string.IsNullOrEmpty(payItemNumber))
            {
                // Matching is by Id against slot 0's history only. With no settings or no match,
                // stripe 1 stays on the blank entry chosen in the loop.
                PavementMarking pm = History(0)?.FirstOrDefault(p => p.Id == payItemNumber);
                if (pm != null)
                    UpdateStripeDropdown(0, pm);
            }
        }

        public ObservableCollection<PavementMarking> ExtraPayItems1 => APC00.ExtraPayItems;
        public ObservableCollection<PavementMarking> ExtraPayItems2 => APC01.ExtraPayItems;
        public ObservableCollection<PavementMarking> ExtraPayItems3 => APC02.ExtraPayItems;
        public ObservableCollection<PavementMarking> ExtraPayItems4 => APC03.ExtraPayItems;
        public ObservableCollection<PavementMarking> ExtraPayItems5 => APC04.ExtraPayItems;
        public ObservableCollection<PavementMarking> ExtraPayItems6 => APC05.ExtraPayItems;

        private static List<PavementMarking> History(int index)
        {
            // Null settings give null, which both callers treat as an empty history.
            if (Program.settings == null)
                return null;
            switch (index)
            {
                case 0: return Program.settings.StripePayItemHistory00;
                case 1: return Program.settings.StripePayItemHistory01;
                case 2: return Program.settings.StripePayItemHistory02;
                case 3: return Program.settings.StripePayItemHistory03;
                case 4: return Program.settings.StripePayItemHistory04;
                // Any index other than 0–4, negative ones included, falls to slot 05.
                default: return Program.settings.StripePayItemHistory05;
            }
        }

        /// <summary>
        /// Fills a stripe's drop-down with a blank entry and its history; selects the given
        /// marking (by its display text), else the blank entry.
        /// </summary>
        private void UpdateStripeDropdown(int index, PavementMarking selectedPM)
        {
            ComboBox combo = stripeCombos[index];
            combo.Items.Clear();
            // Position 0 is the blank entry meaning nothing chosen. Draw Stripes rejects it
            // because its display text is empty.
            combo.Items.Add(new PavementMarking { PayitemDisplay = "" });
            List<PavementMarking> history = History(index);
            if (history != null)
            {
                foreach (PavementMarking payItem in history)
                    combo.Items.Add(payItem);
            }

            // Items are matched on display text, so the first entry with equal text wins. Example:
            // history A, B with B selected gives items blank, A, B and index 2. Null or no match
            // gives 0.
            int found = selectedPM == null ? -1 : combo.Items.Cast<PavementMarking>()
                .ToList().FindIndex(p => p.PayitemDisplay == selectedPM.PayitemDisplay);
            combo.SelectedIndex = found < 0 ? 0 : found;
        }

        private void ButtonSelectStripe_Click(object sender, RoutedEventArgs e)
        {
            // The slot is the clicked button's position in this array, and an unknown sender does
            // nothing.
            int index = Array.FindIndex(new[] { ButtonSelectStripe00, ButtonSelectStripe01, ButtonSelectStripe02, ButtonSelectStripe03, ButtonSelectStripe04, ButtonSelectStripe05 }, b => b == sender);
            if (index < 0)
                return;
            try
            {
                PayItemDatabaseWindow window = new PayItemDatabaseWindow();
                window.Owner = Application.Current.MainWindow;
                window.WindowStartupLocation = WindowStartupLocation.CenterOwner;
                window.ShowDialog();

                if (window.DialogResult == true)
                {
                    var stripePM = new PavementMarking(window.SelectedPayItem2);
                    // The slot index is added to stripe00, so slot 2 records under the kind two
                    // steps after stripe00.
                    mainuserform.AddPavementMarkingHistory(HistoryType.stripe00 + index, stripePM);
                    Program.settings.SaveSettings();
                    // Saving then loading replaces the history lists with what was written, so the
                    // refill below reads the stored history.
                    Program.settings.LoadSettings();
                    UpdateStripeDropdown(index, stripePM);
                }
            }
            catch (Exception ex)
            {
                // Failures from the window or from saving are only logged, and the drop-down keeps
                // its earlier contents.
                Program.LogEx(ex);
            }
        }

        private void ComboStripingMethod_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // Only ComboBoxItem selections change the method; any other selection leaves it as it
            // was.
            if (ComboStripingMethod.SelectedItem is ComboBoxItem item)
                StripeUtility.StripingMethod = item.Content.ToString();
        }

        /// <summary>
        /// Stripe 1 needs a pay item, and so does each ticked stripe; the stripes, their extra pay
        /// items and spacings (all as stripe 1's when the distances are made equal) go to the
        /// command the striping method starts.
        /// </summary>
        private void ButtonDrawStripes_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                Program.InitializeStripes();
                var stripes = new PavementMarking[6];
                for (int i = 0; i < 6; i++)
                {
                    // Stripe 1 is always checked, while unticked slots 2–6 are skipped and stay
                    // null in the array.
                    if (i > 0 && stripeChecks[i].IsChecked != true)
                        continue;
                    PavementMarking pm = stripeCombos[i].SelectedItem as PavementMarking;
                    if (pm == null || string.IsNullOrEmpty(pm.PayitemDisplay) || pm.PavementPayItem == null)
                    {
                        // Returning here means nothing below is assigned and no command starts.
                        Active.InfoMessage(string.Format("Select a pay item for Stripe {0} first.", i + 1));
                        return;
                    }
                    stripes[i] = pm;
                }
                Program.Stripe00 = stripes[0];
                Program.Stripe01 = stripes[1];
                Program.Stripe02 = stripes[2];
                Program.Stripe03 = stripes[3];
                Program.Stripe04 = stripes[4];
                Program.Stripe05 = stripes[5];

                // ToList copies each collection, so later edits in the panel don't change the
                // lists handed over; the items themselves are shared.
                Program.StripingControlList0 = APC00.ExtraPayItems.ToList();
                Program.StripingControlList1 = APC01.ExtraPayItems.ToList();
                Program.StripingControlList2 = APC02.ExtraPayItems.ToList();
                Program.StripingControlList3 = APC03.ExtraPayItems.ToList();
                Program.StripingControlList4 = APC04.ExtraPayItems.ToList();
                Program.StripingControlList5 = APC05.ExtraPayItems.ToList();

                for (int i = 0; i < 6; i++)
                {
                    // All six spacings are set, ticked or not. With equal distances on, box 1
                    // reading 12 and box 4 reading 30, spacing 3 becomes 12.
                    string text = Properties.Settings.Default.userMakeAllDistancesEqual && i > 0 ? spacingBoxes[0].Text : spacingBoxes[i].Text;
                    // Empty or unreadable text becomes 0, and parsing follows the current culture.
                    StripeUtility.StripeSpacings[i] = double.TryParse(text, out double spacing) ? spacing : 0d;
                }

                // The alignment is null when the main form or its alignment control is absent, and
                // is passed on as null.
                StripeUtility.StartStripeCommand(Program.mainform?.alignmentControlsUC?.Alignment);
            }
            catch (Exception ex)
            {
                Program.LogEx(ex);
            }
        }
    }
}
