/*
 * Provides the AutoCAD Civil panel where up to six pavement stripes, each with an optional marker
 * pay item, are chosen and then drawn against a picked curve or alignment, or freehand through a
 * jig. The constructor fills the style, layer, alignment, stripe-history and marker lists. The
 * draw handler checks the rows, resolves each active row's combo text into one of the static
 * Program.Stripe00–05 slots, attaches markers, and then gets a curve and an offset before handing
 * them to DrawStriping. The held curve (curveEntity1) and the current alignment (selAlignment) are
 * shared by most handlers. CleanUpCurveEntity is the single place that releases the curve and
 * clears the stored element and point settings. Station and buffer values travel between handlers
 * through Properties.Settings.Default rather than through fields.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.Civil.DatabaseServices;
using System.Windows.Controls;
using PavementMarkingTool.Common;
using PavementMarkingTool.Common.Forms;
using PavementMarkingTool.Properties;
using PavementMarkingTool.Drawing;
using AcInt = Autodesk.AutoCAD.Internal;
using Autodesk.AutoCAD.DatabaseServices;
using static PavementMarkingTool.Common.DimensionUtility;
using System.Windows.Input;
using AcApp = Autodesk.AutoCAD.ApplicationServices.Application;
using Exception = System.Exception;

namespace PavementMarkingTool
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Documents;
    using System.Windows.Input;

    /// <summary>
    /// Interaction logic for StripingControl.xaml
    /// </summary>
    public partial class StripingControl : System.Windows.Controls.UserControl
    {
        /// <summary>
        /// Set to the hosting window in UserControl_Loaded.
        /// </summary>
        Window parentWindow { get; set; }

        /// <summary>
        /// Loaded once in the constructor and may be null. When it is null the constructor stops
        /// before the marker lists are filled, and GetPavementMarking returns null.
        /// </summary>
        private PayitemDatabase PayitemDatabase { get; set; }

        /// <summary>
        /// Curve currently held for striping; this control owns it. While it is non-null, the draw
        /// handler reuses it instead of prompting. CleanUpCurveEntity unhighlights it, disposes it
        /// and sets it back to null.
        /// </summary>
        Curve curveEntity1 { get; set; }

        /// <summary>
        /// Alignment striping shows the alignment expander and hides the control-point expander;
        /// every other method does the reverse. The method returns without change while
        /// ExpanderAlignment is not yet assigned.
        /// </summary>
        private void SetAlignmentRelatedControlsVisibility()
        {
            if (ExpanderAlignment == null) return;

            if (StripeUtility.StripingMethodAlignment)
            {
                this.ExpanderAlignment.Visibility = System.Windows.Visibility.Visible;
                this.ExpanderControlPoints.Visibility = System.Windows.Visibility.Collapsed;
            }
            else
            {
                this.ExpanderAlignment.Visibility = System.Windows.Visibility.Collapsed;
                this.ExpanderControlPoints.Visibility = System.Windows.Visibility.Visible;
            }
        }


        /// <summary>
        /// Alignment tied to the current striping. It is set by the alignment combo boxes and by
        /// the entity and alignment prompts, and cleared by CleanUpCurveEntity. The draw handler
        /// uses it for station checks and passes its name to DrawStriping.
        /// </summary>
        Alignment selAlignment = null; 

        /// <summary>
        /// When payItemNumber names a pay item in the database, that item is added to the stripe 00
        /// history and selected in the first row.
        /// </summary>
        public StripingControl(string payItemNumber = null)
        {
            PayitemDatabase = PayItemDBUtility.InitializePayItemDatabase();
            InitializeComponent();

            // Each of these fills one combo box with sorted names and restores the saved choice
            // only if it is still in the list.
            SetTextStyles();
            SetLabelStyles();
            SetLabelLevels();

            this.DataContext = Program.settings; // Set the DataContext to the settings object;
            labelStyle.Content = "Leader Style: ";
            ExpanderControlPoints.Visibility = System.Windows.Visibility.Collapsed;
            ExpanderControlPointsDWG.Visibility = System.Windows.Visibility.Visible;
            cbLabelLevel.Content = "Layer: ";
            StripingMethodFreeformLineComboBoxItem.Content = "Freeform";
            StripingMethodFreeformArcComboBoxItem.Visibility = System.Windows.Visibility.Collapsed;

            // Clearing the saved alignment name and both stations means each new control starts
            // with no alignment or station range.
            Properties.Settings.Default.userStripingAlignmentName = string.Empty;
            Properties.Settings.Default.userStartStation = string.Empty;
            Properties.Settings.Default.userEndStation = string.Empty;

            AlignmentUtility.SetAlignmentNames(this.AlignmentCombo);
            AlignmentUtility.SetAlignmentComboboxSelection(this.AlignmentCombo, Properties.Settings.Default.userStripingAlignmentName);
            
            // A zero width collapses the marker column of the grid.
            StripeMarker.Width = new GridLength(00);

            // The combo box binds to the dictionary itself, so each item is a KeyValuePair of name
            // and Alignment. AlignmentComboBox_SelectionChanged relies on this when it casts
            // SelectedItem. An index of -1 leaves nothing selected.
            SortedDictionary<string, Alignment> allAlignments = AlignmentUtility.GetAlignments(true);

            AlignmentComboBox.ItemsSource = allAlignments;
            AlignmentComboBox.SelectedIndex = -1;

            if(!string.IsNullOrEmpty(Properties.Settings.Default.userStripingAlignmentName))
            {
                if(allAlignments.ContainsKey(Properties.Settings.Default.userStripingAlignmentName))
                {
                    // Item order in the combo box follows the SortedDictionary key order, so
                    // counting keys gives the item index. For example, with keys "A", "B" and "C"
                    // and the saved name "B", the loop stops at i = 1.
                    int i = 0;
                    foreach (string key in allAlignments.Keys)
                    {
                        if(key == Properties.Settings.Default.userStripingAlignmentName)
                        {
                            AlignmentComboBox.SelectedIndex = i; 
                            break;
                        }
                        i++;
                    }
                }
            }

            AlignmentUtility.SetAlignmentNames(AlignmentCombo);

            try
            {
                // Element data is cleared, and the settings are saved and then loaded before the
                // six history lists are read into their combo boxes.
                StripeUtility.ClearElementData();
                Program.settings.SaveSettings();
                Program.settings.LoadSettings();

                // Each call puts a blank placeholder at index 0 followed by that row's history,
                // and then selects the placeholder.
                UpdateStripingComboBox(ComboBoxStripe00, Program.settings.StripePayItemHistory00);
                UpdateStripingComboBox(ComboBoxStripe01, Program.settings.StripePayItemHistory01);
                UpdateStripingComboBox(ComboBoxStripe02, Program.settings.StripePayItemHistory02);
                UpdateStripingComboBox(ComboBoxStripe03, Program.settings.StripePayItemHistory03);
                UpdateStripingComboBox(ComboBoxStripe04, Program.settings.StripePayItemHistory04);
                UpdateStripingComboBox(ComboBoxStripe05, Program.settings.StripePayItemHistory05);

                List<PayItem> markers = new List<PayItem>();

                // Both early returns here leave the try block, and with it the method. The marker
                // lists stay empty, InitFromPayItemNumber is skipped, and the Loaded handler is
                // never attached.
                if(PayitemDatabase == null)
                {
                    Program.Log("Pay Item Database not found");
                    return;
                }
                markers = PayitemDatabase.GetMarkers();

                if(markers.Count == 0)
                {
                    Active.InfoMessage("No marker pay items found in the pay item database.");
                    return;
                }
                // Each marker combo gets a leading NonePayItem entry followed by every marker,
                // with nothing selected.
                UpdateMarkerComboBox(this.ComboBoxMarker00, markers);
                UpdateMarkerComboBox(this.ComboBoxMarker01, markers);
                UpdateMarkerComboBox(this.ComboBoxMarker02, markers);
                UpdateMarkerComboBox(this.ComboBoxMarker03, markers);
                UpdateMarkerComboBox(this.ComboBoxMarker04, markers);
                UpdateMarkerComboBox(this.ComboBoxMarker05, markers);

                // This runs after the stripe 00 combo has been filled, so rebuilding that combo
                // here leaves the new item selected.
                InitFromPayItemNumber(payItemNumber);

            }
            catch (Exception ex)
            {
                // Failures are only logged; the control is still created with whatever lists were
                // filled before the exception.
                Program.LogEx(ex);
            }

            Loaded += Form_Loaded;
        }

        private void Form_Loaded(object sender, RoutedEventArgs e)
        {
        }

        /// <summary>
        /// The pay item is wrapped as a PavementMarking and added to the stripe 00 history. The
        /// combo is then rebuilt with isFromSelect set, so index 1, the first history entry after
        /// the blank placeholder, is selected.
        /// </summary>
        private void InitFromPayItemNumber(string payItemNumber)
        {
            
            if (payItemNumber == null) return;

            PayItem stripePayItem  = PayitemDatabase.GetPayItem(payItemNumber);

            if (stripePayItem == null) return;

            PavementMarking stripe = new PavementMarking(stripePayItem);
            mainuserform.AddPavementMarkingHistory(mainuserform.HistoryType.stripe00, stripe);
            Program.settings.SaveSettings();
            Program.settings.LoadSettings();

            UpdateStripingComboBox(ComboBoxStripe00, Program.settings.StripePayItemHistory00, true);

        }

        /// <summary>
        /// The striping method is judged by the combo's displayed text. Empty text rejects the draw
        /// and shows a message.
        /// </summary>
        private bool VerifyStripingMethod()
        {
            if (string.IsNullOrEmpty(ComboStripingMethod.Text))
            {
                Active.InfoMessage("Select a striping method and try again.");
                return false;
            }
            return true;
        }

        /// <summary>
        /// Only the item count is checked, not which item is selected. The selected text is
        /// resolved later by CreateStripe. The button's caption names the row in the message.
        /// </summary>
        private bool VerifyPayItemSelection(System.Windows.Controls.ComboBox comboBox, System.Windows.Controls.Button button)
        {
            if (comboBox.Items.Count == 0)
            {
                Active.InfoMessage(string.Format("Select {0} pay item and try again.", button.Content));
                return false;
            }
            return true;
        }

        /// <summary>
        /// An unchecked optional row always passes. A checked row must pass VerifyPayItemSelection.
        /// </summary>
        private bool VerifySelection(System.Windows.Controls.ComboBox comboBox, System.Windows.Controls.Button button, CheckBox checkbox)
        {
            if (checkbox.IsChecked == true) 
                return VerifyPayItemSelection(comboBox, button);
            return true;
        }

        /// <summary>
        /// The marking is found in the row's history by the combo's displayed text and written
        /// through ref straight into the caller's slot, such as Program.Stripe00. If no match is
        /// found, Program.InitializeStripes runs again before the message names the row's button.
        /// </summary>
        private bool CreateStripe(ref PavementMarking stripe, List<PavementMarking> stripePayItemHistory, System.Windows.Controls.ComboBox comboBox, System.Windows.Controls.Button button)
        {
            stripe = PavementMarking.GetPavementMarkingFromName(stripePayItemHistory, comboBox.Text);
            if (stripe == null)
            {
                Program.InitializeStripes();
                Active.InfoMessage(string.Format("Failed to locate definition of pay item: {0}", button.Content));
                return false;
            }
            return true;
        }

        /// <summary>
        /// An unchecked row returns true without touching the ref target. A checked row is resolved
        /// like row 00.
        /// </summary>
        private bool CreateStripe(ref PavementMarking stripe, List<PavementMarking> stripePayItemHistory, System.Windows.Controls.ComboBox comboBox, System.Windows.Controls.Button button, System.Windows.Controls.CheckBox checkbox)
        {
            if (checkbox.IsChecked == true)
                return CreateStripe(ref stripe, stripePayItemHistory, comboBox, button);
            return true;
        }

        /// <summary>
        /// The point buffer setting is turned off for every method except element points. The
        /// spacing tooltip switches between the perpendicular-line wording and the inside-position
        /// wording, and then the alignment expanders are updated.
        /// </summary>
        private void ComboStripingMethod_SelectionChanged(object sender, System.Windows.Controls.SelectionChangedEventArgs e)
        {
            if(!StripeUtility.StripingMethodElementPoints)
                Properties.Settings.Default.userPointBuffer = false;
            if (StripeUtility.StripingMethodDrawPerpendicular)
                tbStripeSpacing00.ToolTip = "Distance from selected element to end point of perpendicular lines.";
            else 
                tbStripeSpacing00.ToolTip = "Distance from selected element to inside position."; 
            SetAlignmentRelatedControlsVisibility();
        }

        /// <summary>
        /// Alignment striping with an entry chosen in AlignmentComboBox passes at once. In every
        /// other case AlignmentCombo must have a selection, whatever the method. For example,
        /// freeform striping with AlignmentCombo at -1 shows the message and returns false.
        /// </summary>
        private bool VerifyAlignment()
        {
            if (StripeUtility.StripingMethodAlignment && AlignmentComboBox.SelectedIndex >= 0)
                return true;

            if (AlignmentCombo.SelectedIndex < 0)
            {
                Active.InfoMessage("Set alignment before drawing stripe");
                return false;
            }

            return true;

        }

        private void ButtonDrawStripes_Click(object sender, RoutedEventArgs e)
        {
            // The alignment path below forces userPointBuffer to true. The value saved here is
            // written back at the end of the method, after the try block finishes or an exception
            // has been logged.
            bool userPointBuffer = Properties.Settings.Default.userPointBuffer;
            try
            {
                // The clicked button is passed on later to GetOffsetDistanceFromPointToCurve.
                Button button = (Button)sender;
                if (button == null) return;

                if (!VerifyAlignment()) return;
                if (!VerifyStripingMethod()) return;

                // This runs before the six stripe slots are filled below.
                Program.InitializeStripes();

                // Row 00 is always required; rows 01–05 are checked only when their checkbox is
                // ticked. The || chain stops at the first failing row.
                if (!VerifyPayItemSelection(ComboBoxStripe00, ButtonSelectStripe00) ||
                    !VerifySelection(ComboBoxStripe01, ButtonSelectStripe01, CheckBoxStripe01) ||
                    !VerifySelection(ComboBoxStripe02, ButtonSelectStripe02, CheckBoxStripe02) ||
                    !VerifySelection(ComboBoxStripe03, ButtonSelectStripe03, CheckBoxStripe03) ||
                    !VerifySelection(ComboBoxStripe04, ButtonSelectStripe04, CheckBoxStripe04) ||
                    !VerifySelection(ComboBoxStripe05, ButtonSelectStripe05, CheckBoxStripe05))
                {
                    System.Windows.MessageBox.Show("Insufficient stripe data entered.", "Error", MessageBoxButton.OK, MessageBoxImage.Hand);
                    return;
                }

                // The same chain fills Program.Stripe00–05 by ref. A failing row shows its own
                // message first, and then this message box appears.
                if (!CreateStripe(ref Program.Stripe00, Program.settings.StripePayItemHistory00, ComboBoxStripe00, ButtonSelectStripe00) ||
                    !CreateStripe(ref Program.Stripe01, Program.settings.StripePayItemHistory01, ComboBoxStripe01, ButtonSelectStripe01, CheckBoxStripe01) ||
                    !CreateStripe(ref Program.Stripe02, Program.settings.StripePayItemHistory02, ComboBoxStripe02, ButtonSelectStripe02, CheckBoxStripe02) ||
                    !CreateStripe(ref Program.Stripe03, Program.settings.StripePayItemHistory03, ComboBoxStripe03, ButtonSelectStripe03, CheckBoxStripe03) ||
                    !CreateStripe(ref Program.Stripe04, Program.settings.StripePayItemHistory04, ComboBoxStripe04, ButtonSelectStripe04, CheckBoxStripe04) ||
                    !CreateStripe(ref Program.Stripe05, Program.settings.StripePayItemHistory05, ComboBoxStripe05, ButtonSelectStripe05, CheckBoxStripe05))
                {
                    System.Windows.MessageBox.Show("Insufficient stripe data entered.", "Error", MessageBoxButton.OK, MessageBoxImage.Hand);
                    return;
                }

                // Each slot's marker is cleared first. It is then set only when a real pay item is
                // chosen, so both "no selection" and the NonePayItem entry leave it null. The five
                // blocks that follow do the same for slots 01–05.
                if (Program.Stripe00 != null)
                {
                    Program.Stripe00.MarkerPayItem = null;
                    if (ComboBoxMarker00.SelectedItem != null && !(ComboBoxMarker00.SelectedItem is NonePayItem))
                        Program.Stripe00.MarkerPayItem = ComboBoxMarker00.SelectedItem as PayItem;
                }
                if (Program.Stripe01 != null)
                {
                    Program.Stripe01.MarkerPayItem = null;
                    if (ComboBoxMarker01.SelectedItem != null && !(ComboBoxMarker01.SelectedItem is NonePayItem))
                        Program.Stripe01.MarkerPayItem = ComboBoxMarker01.SelectedItem as PayItem;
                }
                if (Program.Stripe02 != null)
                {
                    Program.Stripe02.MarkerPayItem = null;
                    if (ComboBoxMarker02.SelectedItem != null && !(ComboBoxMarker02.SelectedItem is NonePayItem))
                        Program.Stripe02.MarkerPayItem = ComboBoxMarker02.SelectedItem as PayItem;
                }
                if (Program.Stripe03 != null)
                {
                    Program.Stripe03.MarkerPayItem = null;
                    if (ComboBoxMarker03.SelectedItem != null && !(ComboBoxMarker03.SelectedItem is NonePayItem))
                        Program.Stripe03.MarkerPayItem = ComboBoxMarker03.SelectedItem as PayItem;
                }
                if (Program.Stripe04 != null)
                {
                    Program.Stripe04.MarkerPayItem = null;
                    if (ComboBoxMarker04.SelectedItem != null && !(ComboBoxMarker04.SelectedItem is NonePayItem))
                        Program.Stripe04.MarkerPayItem = ComboBoxMarker04.SelectedItem as PayItem;
                }
                if (Program.Stripe05 != null)
                {
                    Program.Stripe05.MarkerPayItem = null;
                    if (ComboBoxMarker05.SelectedItem != null && !(ComboBoxMarker05.SelectedItem is NonePayItem))
                        Program.Stripe05.MarkerPayItem = ComboBoxMarker05.SelectedItem as PayItem;
                }

                // The striping alignment name is copied into the general alignment setting.
                Properties.Settings.Default.userAlignmentName = Properties.Settings.Default.userStripingAlignmentName;

                // Alignment striping needs an alignment and both stations. Each station must pass
                // ValidStation against selAlignment, and a failure message quotes the alignment's
                // own start and end stations.
                if (StripeUtility.StripingMethodAlignment)
                {
                    if (selAlignment == null || string.IsNullOrEmpty(Properties.Settings.Default.userStartStation) || string.IsNullOrEmpty(Properties.Settings.Default.userEndStation))
                    {
                        System.Windows.MessageBox.Show("Striping method Alignment requires selection of an Alignment, start station, and end station.", "Error", MessageBoxButton.OK, MessageBoxImage.Hand);
                        return;
                    }

                    if(!AlignmentUtility.ValidStation(selAlignment, Properties.Settings.Default.userStartStation, out var x))
                    {
                        System.Windows.MessageBox.Show($"Start station must be between {AlignmentUtility.GetStartStation(selAlignment)} and {AlignmentUtility.GetEndStation(selAlignment)}", "Error", MessageBoxButton.OK, MessageBoxImage.Hand);
                        return;
                    }
                    if (!AlignmentUtility.ValidStation(selAlignment, Properties.Settings.Default.userEndStation, out var y))
                    {
                        System.Windows.MessageBox.Show($"End station must be between {AlignmentUtility.GetStartStation(selAlignment)} and {AlignmentUtility.GetEndStation(selAlignment)}", "Error", MessageBoxButton.OK, MessageBoxImage.Hand);
                        return;
                    }
                }

                // These three methods all need a curve and an offset from it. Freeform striping is
                // handled separately below.
                if (StripeUtility.StripingMethodElementPoints || 
                    StripeUtility.StripingMethodDrawPerpendicular || 
                    StripeUtility.StripingMethodAlignment)
                {
                    Curve curveEntity = null;
                    string name = string.Empty;

                    // A curve already held from ButtonSelectEntity or SelectAlignment is reused.
                    // Otherwise the prompt matches the method, and the prompt may also set
                    // selAlignment through its ref argument. A cancelled prompt clears the stored
                    // element and point settings and ends the draw.
                    if (curveEntity1 == null)
                    {
                        if (StripeUtility.StripingMethodAlignment)
                            StripingUtilityDWG.PromptUserForAlignment(ref curveEntity, ref selAlignment, ref name);
                        else 
                            StripingUtilityDWG.PromptUserForEntity(ref curveEntity, ref selAlignment, ref name); 
                        if (curveEntity == null)
                        {
                            CleanUpCurveEntity();
                            return;
                        }
                        curveEntity1 = curveEntity;

                        StripingUtilityDWG.UpdateFirstUserControlValues(name);
                        StripingUtilityDWG.FormatPointFieldContent(selAlignment, curveEntity1);

                    }

                    // The start buffer is the distance between the user's start station and the
                    // alignment's start station. The end buffer is the distance between the
                    // alignment's end station and the user's end station. userPointBuffer is set
                    // to true for this draw.
                    if(StripeUtility.StripingMethodAlignment)
                    {
                        Properties.Settings.Default.userPointBuffer = true;
                        Properties.Settings.Default.userStripeStartBuffer = AlignmentUtility.DistanceBetweenStations(Properties.Settings.Default.userStartStation, AlignmentUtility.GetStartStation(selAlignment));
                        Properties.Settings.Default.userStripeEndBuffer = AlignmentUtility.DistanceBetweenStations(AlignmentUtility.GetEndStation(selAlignment), Properties.Settings.Default.userEndStation);
                    }


                    // The user picks a point relative to the curve; the offset is returned and the
                    // picked point comes back through selPoint.
                    Point3d selPoint;
                    double offset = StripingUtilityDWG.GetOffsetDistanceFromPointToCurve(button, curveEntity1, out selPoint);


                    string alignmentName = string.Empty;
                    if (selAlignment != null)
                        alignmentName = selAlignment.Name;
                    // alignmentName stays empty when no alignment is set.
                    DrawStriping drawStriping = new DrawStriping(curveEntity1, offset, selPoint, alignmentName);

                    // Six empty polylines, one for each of the six stripe slots, are passed by
                    // reference to AddToDrawing.
                    List<Polyline> stripingList = new List<Polyline>();
                    stripingList.Add(new Polyline());
                    stripingList.Add(new Polyline());
                    stripingList.Add(new Polyline());
                    stripingList.Add(new Polyline());
                    stripingList.Add(new Polyline());
                    stripingList.Add(new Polyline());
                    drawStriping.AddToDrawing(ref stripingList);


                    // The held curve is released after every draw, so the next draw prompts again
                    // unless a curve is picked beforehand.
                    CleanUpCurveEntity();
                }
                else if(StripeUtility.StripingMethodFreeform)
                {
                    // Freeform striping runs its own jig and does not use the held curve or the
                    // offset.
                    FreeformStripe.RunFreeformStripeJig();
                }

            }
            catch (System.Exception ex)
            {
                // The exception is logged and not rethrown, so the point buffer restore below
                // still runs.
                Program.LogEx(ex);
            }
            Properties.Settings.Default.userPointBuffer = userPointBuffer;
        }

        /// <summary>
        /// Opens the pay item database dialog. On OK, the chosen item is wrapped, added to the
        /// given history, and settings are saved and then loaded. The combo is rebuilt with index 1
        /// selected, the first entry after the blank placeholder. A cancelled dialog changes
        /// nothing.
        /// </summary>
        private void SelectStripe(mainuserform.HistoryType historyType, System.Windows.Controls.ComboBox comboBoxStripe, List<PavementMarking> stripePayItemHistory)
        {
            try
            {
                var dialog = new PayItemDatabaseWindow();
                dialog.ShowDialog();
                if (dialog.DialogResult == true)
                {
                    var imprintableStripe = new PavementMarking(dialog.SelectedPayItem2);
                    mainuserform.AddPavementMarkingHistory(historyType, imprintableStripe);
                    Program.settings.SaveSettings();
                    Program.settings.LoadSettings();

                    UpdateStripingComboBox(comboBoxStripe, stripePayItemHistory, true);
                }
            }
            catch (System.Exception ex)
            {
                Program.LogEx(ex);
            }
        }

        /// <summary>
        /// Each of the six select buttons passes its own history type, combo box and history list
        /// to SelectStripe.
        /// </summary>
        private void ButtonSelectStripe00_Click(object sender, RoutedEventArgs e)
        {
            SelectStripe(mainuserform.HistoryType.stripe00, ComboBoxStripe00, Program.settings.StripePayItemHistory00);
        }

        private void ButtonSelectStripe01_Click(object sender, RoutedEventArgs e)
        {
            SelectStripe(mainuserform.HistoryType.stripe01, ComboBoxStripe01, Program.settings.StripePayItemHistory01);
        }

        private void ButtonSelectStripe02_Click(object sender, RoutedEventArgs e)
        {
            SelectStripe(mainuserform.HistoryType.stripe02, ComboBoxStripe02, Program.settings.StripePayItemHistory02);
        }

        private void ButtonSelectStripe03_Click(object sender, RoutedEventArgs e)
        {
            SelectStripe(mainuserform.HistoryType.stripe03, ComboBoxStripe03, Program.settings.StripePayItemHistory03);
        }

        private void ButtonSelectStripe04_Click(object sender, RoutedEventArgs e)
        {
            SelectStripe(mainuserform.HistoryType.stripe04, ComboBoxStripe04, Program.settings.StripePayItemHistory04);
        }

        private void ButtonSelectStripe05_Click(object sender, RoutedEventArgs e)
        {
            SelectStripe(mainuserform.HistoryType.stripe05, ComboBoxStripe05, Program.settings.StripePayItemHistory05);
        }

        /// <summary>
        /// The NonePayItem entry sits at index 0 and nothing is selected. The draw handler treats
        /// both "no selection" and NonePayItem as "no marker".
        /// </summary>
        private void UpdateMarkerComboBox(System.Windows.Controls.ComboBox comboBoxMarker, List<PayItem> payItems)
        {
            comboBoxMarker.Items.Clear();
            comboBoxMarker.Items.Add(new NonePayItem());
            foreach (PayItem payItem in payItems)
            {
                comboBoxMarker.Items.Add(payItem);
            }
            comboBoxMarker.SelectedIndex = -1;
        }
        
        /// <summary>
        /// Rebuilds the combo from the history without the blank placeholder, unlike the other
        /// overload. It then selects the entry whose pay item attributes Id matches
        /// pavementMarking. If no entry matches, the combo is left with nothing selected, because
        /// clearing the items also clears the selection.
        /// </summary>
        private void UpdateStripingComboBox(System.Windows.Controls.ComboBox comboBoxStriping, List<PavementMarking> stripePayItemHistory, PavementMarking pavementMarking)
        {

            comboBoxStriping.Items.Clear();
            foreach (PavementMarking item in stripePayItemHistory)
                comboBoxStriping.Items.Add(item);

            foreach (object item in comboBoxStriping.Items)
            {
                PavementMarking stripe = item as PavementMarking;
                if (stripe == null)
                {
                    break;
                }
                // For example, a picked stripe whose Id matches the third history entry leaves
                // that entry selected, and the loop stops there.
                if (pavementMarking.PavementPayItem.attributes.Id == stripe.PavementPayItem.attributes.Id)
                {
                    comboBoxStriping.SelectedItem = item;
                    break;
                }
            }
        }

        /// <summary>
        /// The blank placeholder always sits at index 0, ahead of the history. For example, with a
        /// history of three, the combo holds four items; isFromSelect selects index 1, and
        /// otherwise index 0 is selected. With an empty history, index 0 is selected even when
        /// isFromSelect is true.
        /// </summary>
        private void UpdateStripingComboBox(System.Windows.Controls.ComboBox comboBoxStriping, List<PavementMarking> stripePayItemHistory, bool isFromSelect = false)
        {

            comboBoxStriping.Items.Clear();
            PavementMarking p = new PavementMarking();
            p.PayitemDisplay = "";
            comboBoxStriping.Items.Add(p);
            foreach (PavementMarking item in stripePayItemHistory)
                comboBoxStriping.Items.Add(item);

            if (isFromSelect)
            {
                if (comboBoxStriping.Items.Count > 1)
                {
                    comboBoxStriping.SelectedIndex = 1;
                    return;
                }
            }

            if (comboBoxStriping.Items.Count > 0)
                comboBoxStriping.SelectedIndex = 0;
        }

        /// <summary>
        /// The stored element id and point settings, and selAlignment, are cleared on every call.
        /// The remaining steps run only when a curve is held.
        /// </summary>
        private void CleanUpCurveEntity()
        {
            Properties.Settings.Default.userStripeElementId = "";
            Properties.Settings.Default.userStripeStartPoint = "";
            Properties.Settings.Default.userStripeEndPoint = "";

            selAlignment = null; 
            if (curveEntity1 == null) return;

            // The curve is unhighlighted before Dispose because it cannot be used after it has
            // been disposed.
            curveEntity1.Unhighlight();
            curveEntity1.Dispose();
            curveEntity1 = null;
            selAlignment = null; 
            // Changing these indexes raises the combos' SelectionChanged handlers, which can set
            // selAlignment again from the item at index 0. InitializeStationControls then works
            // from that alignment rather than from null.
            AlignmentCombo.SelectedIndex = 0;
            AlignmentComboBox.SelectedIndex = 0;

            InitializeStationControls();
        }

        /// <summary>
        /// Any previous curve is released before prompting, so a cancelled prompt leaves no curve
        /// held. A picked curve is stored for the next draw, and the prompt may also set
        /// selAlignment.
        /// </summary>
        private void ButtonSelectEntity_Click(object sender, RoutedEventArgs e)
        {
            CleanUpCurveEntity();
            Curve curveEntity = null;
            string name = string.Empty;

            StripingUtilityDWG.PromptUserForEntity( ref curveEntity, ref selAlignment, ref name);
            if (curveEntity == null) return;
            curveEntity1 = curveEntity;

            StripingUtilityDWG.UpdateFirstUserControlValues(name);
            StripingUtilityDWG.FormatPointFieldContent(selAlignment, curveEntity1);

        }

        /// <summary>
        /// Returns without reading a point when no curve is held.
        /// </summary>
        private void ButtonSelectPoint_Click(object sender, RoutedEventArgs e)
        {
            Button button = (Button)sender;
            if (button == null) return;


            if (curveEntity1 == null)
                return;

            Point3d point = StripingUtilityDWG.ReadPointFromCurve(curveEntity1);

            string end = StripingUtilityDWG.FormatPointString(point, selAlignment);


        }

        /// <summary>
        /// Clears any stored element and point state so each load starts without a held curve.
        /// </summary>
        private void UserControl_Loaded(object sender, RoutedEventArgs e)
        {
            parentWindow = Window.GetWindow(this);
            LabelElement.Content = "Entity:";

            CleanUpCurveEntity();
        }

        /// <summary>
        /// Releases the held curve and its highlight when the control is unloaded.
        /// </summary>
        private void UserControl_Unloaded(object sender, RoutedEventArgs e)
        {
            CleanUpCurveEntity();
        }



        private void ButtonSelectAlignment_Click(object sender, RoutedEventArgs e)
        {

        }

        private void ButtonAssocAlignment_Click(object sender, RoutedEventArgs e)
        {
        }

        /// <summary>
        /// The saved style is read before the list is cleared. It is restored only if the rebuilt
        /// list, sorted with NaturalStringComparer, still contains it; otherwise the combo keeps no
        /// saved text.
        /// </summary>
        public void SetLabelStyles()
        {
            string saveStyle = Properties.Settings.Default.userLabelDimensionStyle;

            comboLabelStyle.Items.Clear();

            List<string> styles = new List<string>();

            BuildLabelStyleList(ref styles);

            styles = styles.OrderBy(x => x, new NaturalStringComparer()).ToList();

            foreach (string style in styles)
                comboLabelStyle.Items.Add(style);

            if (comboLabelStyle.Items.Contains(saveStyle))
                comboLabelStyle.Text = saveStyle;
        }

        /// <summary>
        /// Works the same way for layer names and the saved label layer.
        /// </summary>
        public void SetLabelLevels()
        {
            string level = Properties.Settings.Default.userLabelLevelName;

            cbPanelLabelLevel.Items.Clear();

            List<string> allLevels = new List<string>();
            LevelUtility.BuilldLayerList(ref allLevels);

            allLevels = allLevels.OrderBy(x => x, new NaturalStringComparer()).ToList();


            foreach (string item in allLevels)
                cbPanelLabelLevel.Items.Add(item);

            if (cbPanelLabelLevel.Items.Contains(level))
                cbPanelLabelLevel.Text = level;
        }


        /// <summary>
        /// Works the same way for text style names and the saved label text style.
        /// </summary>
        public void SetTextStyles()
        {
            string saveStyle = Properties.Settings.Default.userLabelTextStyle;

            cbPanelTextStyle.Items.Clear();

            List<string> styles = new List<string>();

            TextUtility.BuilldTextStyleList(ref styles);

            styles = styles.OrderBy(x => x, new NaturalStringComparer()).ToList();

            foreach (string style in styles)
                cbPanelTextStyle.Items.Add(style);

            if (cbPanelTextStyle.Items.Contains(saveStyle))
                cbPanelTextStyle.Text = saveStyle;

        }

        /// <summary>
        /// Ticking or clearing a row's checkbox resets that row to index 0, the blank placeholder.
        /// The IsInitialized check skips this while the control is still being built.
        /// </summary>
        private void UpdateComboBoxForActiveStatus(System.Windows.Controls.ComboBox comboBoxStriping)
        {
            if (this.IsInitialized == false) return;

            if (comboBoxStriping.Items.Count > 0)
                comboBoxStriping.SelectedIndex = 0;
        }

        /// <summary>
        /// Only rows 01–05 have checkboxes; row 00 is always active.
        /// </summary>
        private void CheckBoxStripe01_Click(object sender, RoutedEventArgs e)
        {
            UpdateComboBoxForActiveStatus(this.ComboBoxStripe01);
        }

        private void CheckBoxStripe02_Click(object sender, RoutedEventArgs e)
        {
            UpdateComboBoxForActiveStatus(this.ComboBoxStripe02);
        }

        private void CheckBoxStripe03_Click(object sender, RoutedEventArgs e)
        {
            UpdateComboBoxForActiveStatus(this.ComboBoxStripe03);
        }

        private void CheckBoxStripe04_Click(object sender, RoutedEventArgs e)
        {
            UpdateComboBoxForActiveStatus(this.ComboBoxStripe04);
        }

        private void CheckBoxStripe05_Click(object sender, RoutedEventArgs e)
        {
            UpdateComboBoxForActiveStatus(this.ComboBoxStripe05);
        }

        /// <summary>
        /// Returns null when either argument is empty, when there is no database, or when the
        /// database has no pay item matching both the number and the description.
        /// </summary>
        private PavementMarking GetPavementMarking(string payItemNumber, string payItemDescription)
        {
            if (string.IsNullOrEmpty(payItemNumber)) return null;
            if (string.IsNullOrEmpty(payItemDescription)) return null;

            if (PayitemDatabase == null) return null;

            PayItem payItem = PayitemDatabase.GetPayItem(payItemNumber, payItemDescription);

            if (payItem == null) return null;
            return new PavementMarking(payItem);
        }

        /// <summary>
        /// Returns true once a valid stripe entity is picked and its pay item is found in the
        /// database. The transaction is never committed, so disposing it only ends the read.
        /// </summary>
        private bool SelectStripePaymentMarking(ref PavementMarking pavementMarking)
        {
            // The out value is cleared first, so the caller sees null on every failure path.
            pavementMarking = null;

            using (Transaction trx = Active.Database.TransactionManager.StartTransaction())
            {

                // The prompt reads the picked entity inside this transaction.
                SelectedEntity selEntity = PromptForEntityEndingEventHandler.GetEntity(Active.Document, trx, "Select a stripe.");

                if (selEntity == null)
                {
                    Active.InfoMessage("No entity selected, or selected entity could not be processed.");

                    return false;
                }

                string strMessage = selEntity.Message;
                Curve curveEntity = (Curve)selEntity.SelectedObject;

                if (curveEntity == null)
                {
                    Active.InfoMessage("Selected entity could not be converted to curve.");
                    return false;
                }

                // The entity is wrapped by its ObjectId; IsValid being false means the curve is
                // not one of this tool's stripes.
                PavmentMarkingEntity pavement = new PavmentMarkingEntity(curveEntity.Id);

                if(!pavement.IsValid)
                {
                    Active.InfoMessage("Selected entity was not a stripe.");
                    return false;
                }

                // The pay item number and description stored on the stripe are looked up in the
                // database. Returns false if no match is found.
                pavementMarking = GetPavementMarking(pavement.PayItem, pavement.Description);

                return pavementMarking != null;
            }
        }

        /// <summary>
        /// A stripe picked in the drawing is added to this row's history, and settings are saved
        /// and then loaded. The combo is rebuilt with the matching entry selected and without the
        /// blank placeholder. The handlers for rows 01–05 below work the same way for their own
        /// rows.
        /// </summary>
        private void ButtonPickStripe00_Click(object sender, RoutedEventArgs e)
        {
            PavementMarking pavementMarking = null;

            if (SelectStripePaymentMarking(ref pavementMarking))
            {
                mainuserform.AddPavementMarkingHistory(mainuserform.HistoryType.stripe00, pavementMarking);
                Program.settings.SaveSettings();
                Program.settings.LoadSettings();

                UpdateStripingComboBox(ComboBoxStripe00, Program.settings.StripePayItemHistory00, pavementMarking);
            }
            else
            {
                // The selection method may already have shown a more specific message before this
                // one.
                Active.InfoMessage("No stripe selected.");
            }
        }

        private void ButtonPickStripe01_Click(object sender, RoutedEventArgs e)
        {
            PavementMarking pavementMarking = null;

            if (SelectStripePaymentMarking(ref pavementMarking))
            {
                mainuserform.AddPavementMarkingHistory(mainuserform.HistoryType.stripe01, pavementMarking);
                Program.settings.SaveSettings();
                Program.settings.LoadSettings();

                UpdateStripingComboBox(ComboBoxStripe01, Program.settings.StripePayItemHistory01, pavementMarking);
            }
            else
            {
                Active.InfoMessage("No stripe selected.");
            }
        }

        private void ButtonPickStripe02_Click(object sender, RoutedEventArgs e)
        {
            PavementMarking pavementMarking = null;

            if (SelectStripePaymentMarking(ref pavementMarking))
            {
                mainuserform.AddPavementMarkingHistory(mainuserform.HistoryType.stripe02, pavementMarking);
                Program.settings.SaveSettings();
                Program.settings.LoadSettings();

                UpdateStripingComboBox(ComboBoxStripe02, Program.settings.StripePayItemHistory02, pavementMarking);
            }
            else
            {
                Active.InfoMessage("No stripe selected.");
            }
        }

        private void ButtonPickStripe03_Click(object sender, RoutedEventArgs e)
        {
            PavementMarking pavementMarking = null;

            if (SelectStripePaymentMarking(ref pavementMarking))
            {
                mainuserform.AddPavementMarkingHistory(mainuserform.HistoryType.stripe03, pavementMarking);
                Program.settings.SaveSettings();
                Program.settings.LoadSettings();

                UpdateStripingComboBox(ComboBoxStripe03, Program.settings.StripePayItemHistory03, pavementMarking);
            }
            else
            {
                Active.InfoMessage("No stripe selected.");
            }
        }

        private void ButtonPickStripe04_Click(object sender, RoutedEventArgs e)
        {
            PavementMarking pavementMarking = null;

            if (SelectStripePaymentMarking(ref pavementMarking))
            {
                mainuserform.AddPavementMarkingHistory(mainuserform.HistoryType.stripe04, pavementMarking);
                Program.settings.SaveSettings();
                Program.settings.LoadSettings();

                UpdateStripingComboBox(ComboBoxStripe04, Program.settings.StripePayItemHistory04, pavementMarking);
            }
            else
            {
                Active.InfoMessage("No stripe selected.");
            }
        }

        private void ButtonPickStripe05_Click(object sender, RoutedEventArgs e)
        {
            PavementMarking pavementMarking = null;

            if (SelectStripePaymentMarking(ref pavementMarking))
            {
                mainuserform.AddPavementMarkingHistory(mainuserform.HistoryType.stripe05, pavementMarking);
                Program.settings.SaveSettings();
                Program.settings.LoadSettings();

                UpdateStripingComboBox(ComboBoxStripe05, Program.settings.StripePayItemHistory05, pavementMarking);
            }
            else
            {
                Active.InfoMessage("No stripe selected.");
            }
        }

        private void ButtonLabelStripe_Click(object sender, RoutedEventArgs e)
        {
            // Label placement is handled entirely by the label jig.
            StripeLabelDrawJig.RunPavementMarkingLabelJig();
        }

        /// <summary>
        /// With an alignment, both stations are set to its full range and both buffers are zeroed.
        /// Without one, both stations are emptied and the buffers are left as they are.
        /// </summary>
        private void InitializeStationControls()
        {
            if(selAlignment == null)
            {
                Properties.Settings.Default.userStartStation = string.Empty;
                Properties.Settings.Default.userEndStation = string.Empty;
            }
            else
            {
                Properties.Settings.Default.userStartStation = AlignmentUtility.GetStartStation(selAlignment);
                Properties.Settings.Default.userEndStation = AlignmentUtility.GetEndStation(selAlignment);
                Properties.Settings.Default.userStripeStartBuffer = 0;
                Properties.Settings.Default.userStripeEndBuffer = 0;
            }
        }

        /// <summary>
        /// A null alignment resets both combos to index 0 and the station values. Otherwise the
        /// alignment is found by name in AlignmentCombo, and the same index is applied to
        /// AlignmentComboBox, so both lists must hold the alignments in the same order. An
        /// unmatched name gives -1, which clears both selections.
        /// </summary>
        private void OnAlignmentSelected(Alignment alignment)
        {

            selAlignment = alignment;

            if (selAlignment == null)
            {
                AlignmentCombo.SelectedIndex = 0;
                AlignmentComboBox.SelectedIndex = 0;
                InitializeStationControls();
                return;
            }

            List<string> alignmentItems = new List<string>();

            foreach (object item in AlignmentCombo.Items)
                alignmentItems.Add(item.ToString());
            int index;
            index = alignmentItems.FindIndex(x => x.Equals(alignment.Name));
            AlignmentCombo.SelectedIndex = index;
            AlignmentComboBox.SelectedIndex = index;
            InitializeStationControls();
        }

        /// <summary>
        /// The previous curve is released before prompting. Whatever the prompt returns, including
        /// nulls after a cancel, becomes the held curve and alignment, and the combos and stations
        /// are then synced to it.
        /// </summary>
        private void SelectAlignment()
        {
            CleanUpCurveEntity();
            Curve curveEntity = null;
            string name = string.Empty;
            Alignment outAlignment = null;

            StripingUtilityDWG.PromptUserForAlignment(ref curveEntity, ref outAlignment, ref name);
            selAlignment = outAlignment;
            curveEntity1 = curveEntity;

            OnAlignmentSelected(outAlignment);
        }

        /// <summary>
        /// Both alignment lists are rebuilt from the drawing, and AlignmentComboBox is left with
        /// nothing selected.
        /// </summary>
        private void ImageRefresh_MouseDown(object sender, MouseButtonEventArgs e)
        {
            AlignmentUtility.SetAlignmentNames(this.AlignmentCombo);

            SortedDictionary<string, Alignment> allAlignments = AlignmentUtility.GetAlignments(true);

            AlignmentComboBox.ItemsSource = allAlignments;
            AlignmentComboBox.SelectedIndex = -1;
        }

        private void ImageAlignment_MouseDown(object sender, MouseButtonEventArgs e)
        {
            SelectAlignment();
        }

        /// <summary>
        /// SelectedItem is a KeyValuePair because the combo is bound to the alignment dictionary.
        /// The chosen alignment's name is saved, and the stations are reset to its full range.
        /// </summary>
        private void AlignmentComboBox_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if(AlignmentComboBox.SelectedItem != null)
            {
                KeyValuePair<string, Alignment> selectedAlignment = (KeyValuePair<string, Alignment>)AlignmentComboBox.SelectedItem;
                Properties.Settings.Default.userStripingAlignmentName = selectedAlignment.Key;
                selAlignment = selectedAlignment.Value;
                InitializeStationControls();

            }
            else if (AlignmentComboBox.SelectionBoxItem != null)
            {
                object selectedItem = AlignmentComboBox.SelectionBoxItem;

                if (selectedItem.GetType() == typeof(KeyValuePair<string, Alignment>))
                {
                    KeyValuePair<string, Alignment> mySelectedItem = (KeyValuePair<string, Alignment>)selectedItem;
                    Properties.Settings.Default.userStripingAlignmentName = mySelectedItem.Key;
                    selAlignment = mySelectedItem.Value;
                    InitializeStationControls();
                }
            }
        }

        private void btnOpenLogFolder_Click(object sender, RoutedEventArgs e)
        {
            LogUtility.OpenLogFile();
        }

        /// <summary>
        /// Ignores changes made during construction and empty entries. The current alignment is
        /// kept unless the name lookup succeeds. Under alignment striping, the stations are then
        /// reset to the alignment's full range.
        /// </summary>
        private void AlignmentCombo_SelectionChanged(object sender, System.Windows.Controls.SelectionChangedEventArgs e)
        {
            if (this.IsInitialized == false) return;
            if (AlignmentCombo.SelectedItem == null) return;
            if (string.IsNullOrEmpty(AlignmentCombo.SelectedItem.ToString())) return;

            Alignment alignment = selAlignment;
            string alignmentName = AlignmentCombo.SelectedItem.ToString();

            if (AlignmentUtility.SetCurrentAlignmentFromName(alignmentName, ref alignment))
                selAlignment = alignment;

            if (StripeUtility.StripingMethodAlignment)
            {
                Properties.Settings.Default.userStartStation = AlignmentUtility.GetStartStation(selAlignment);
                Properties.Settings.Default.userEndStation = AlignmentUtility.GetEndStation(selAlignment);
            }
        }

        /// <summary>
        /// Runs the same alignment prompt as clicking the alignment image.
        /// </summary>
        private void AlignmentButton_Click(object sender, System.Windows.RoutedEventArgs e)
        {
            SelectAlignment();
        }
    }

}
