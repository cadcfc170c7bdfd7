/*
 * Hosts a WPF panel inside AutoCAD Civil 3D that collects up to six pavement marking pay items and
 * a base curve (a picked entity or an alignment), then draws striping along that curve or starts a
 * freeform jig. Each of the six stripe slots pairs a combo box with a history list in
 * Program.settings, and pay items reach a history either from the pay item database dialog or by
 * picking an existing stripe in the drawing. After every history change, settings are saved and
 * reloaded before the combo is refilled. The chosen curve, alignment and user points live in this
 * control's fields, while station, point and buffer text live in Settings.Default, which the
 * bindings display. The draw button validates the slots, resolves them into the shared
 * Program.Stripe fields, and then hands the curve, offset and label point to DrawStriping.
 */
extern alias PlaceBlockGroupCore;
using System;
using System.Linq;
using System.Collections.Generic;
using System.Windows.Controls;
using System.Windows;
using Common;
using PavementMarkingToolsCore.Drawing;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.Civil.DatabaseServices;
using PavementMarkingToolsCore.Properties;

namespace PavementMarkingToolsCore
{
    /// <summary>
    /// Interaction logic for StripingControl.xaml
    /// </summary>
    public partial class StripingControl : UserControl
    {
        /// <summary>
        /// This is used to keep track of pay item information, and access semantics.
        /// </summary>
        private PayitemDatabase PayitemDatabase { get; set; }

        /// <summary>
        /// The alignment currently used for striping.
        /// </summary>
        private Alignment selAlignment = null;

        /// <summary>
        /// Pay item number 1 should be the striping control Acad user interface,
        /// if not pay item number is available should be null (or pay item number found).
        /// </summary>
        /// <param name="payItemNumber"></param>
        public StripingControl(string payItemNumber = null)
        {
            // The pay item database is built before the visual tree and may come back null; the
            // constructor and GetPavementMarking both test for that before using it.
            PayitemDatabase = PayItemDBUtility.InitializePayItemDatabase();

            InitializeComponent();

            // XAML bindings read and write the shared Program.settings object, so values typed
            // here are visible to the rest of the program.
            DataContext = Program.settings;

            ExpanderControlPoints.Visibility = System.Windows.Visibility.Collapsed;
            ExpanderControlPointsDWG.Visibility = System.Windows.Visibility.Visible;

            // Only a single freeform entry is offered: the line item is relabelled and the arc
            // item is hidden.
            StripingMethodFreeformLineComboBoxItem.Content = "Freeform";
            StripingMethodFreeformArcComboBoxItem.Visibility = System.Windows.Visibility.Collapsed;

            // Station and alignment text are cleared so that a new panel does not show values left
            // in Settings.Default by an earlier session.
            Settings.Default.userStripingAlignmentName = string.Empty;
            Settings.Default.userStartStation = string.Empty;
            Settings.Default.userEndStation = string.Empty;

            // A zero-width grid column hides the stripe marker column without removing it from the
            // layout.
            StripeMarker.Width = new GridLength(0.0);

            // SelectedIndex -1 leaves no alignment chosen, so VerifyAlignment blocks drawing until
            // the user picks one.
            var alignments = AlignmentUtility.GetAlignments(true);
            AlignmentComboBox.ItemsSource = alignments;
            AlignmentComboBox.SelectedIndex = -1;

            // The station or point rows are shown to match whichever striping method StripeUtility
            // reports at construction time.
            SetAlignmentRelatedControlsVisibility();

            try
            {
                StripeUtility.ClearElementData();

                // Saving and then reloading makes the six history lists come from the persisted
                // store before they fill the combo boxes.
                Program.settings.SaveSettings();
                Program.settings.LoadSettings();

                // Striping data sources.
                UpdateStripingComboBox(ComboBoxStripe00, Program.settings.StripePayItemHistory00);
                // Each slot is filled by the bool overload of UpdateStripingComboBox, so every
                // combo starts with a blank placeholder at index 0 and that placeholder is
                // selected.
                UpdateStripingComboBox(ComboBoxStripe01, Program.settings.StripePayItemHistory01);
                UpdateStripingComboBox(ComboBoxStripe02, Program.settings.StripePayItemHistory02);
                UpdateStripingComboBox(ComboBoxStripe03, Program.settings.StripePayItemHistory03);
                UpdateStripingComboBox(ComboBoxStripe04, Program.settings.StripePayItemHistory04);
                UpdateStripingComboBox(ComboBoxStripe05, Program.settings.StripePayItemHistory05);

                var markers = new List<PayItem>();
                // Returning here exits the constructor, so neither InitFromPayItemNumber nor the
                // Form_Loaded subscription at the end is reached.
                if (this.PayitemDatabase == null)
                {
                    LogUtility.Log("Pay Item Database not found");
                    return;
                }

                // The marker list is only tested for emptiness. With no markers, the user is told
                // and the constructor returns early in the same way.
                markers = this.PayitemDatabase.GetMarkers();
                if (markers.Count == 0)
                {
                    Active.InfoMessage("No marker pay items found in the pay item database.");
                    return;
                }

                // When the caller supplied a pay item number, it is preselected in slot 0.
                InitFromPayItemNumber(payItemNumber);
            }
            catch (System.Exception ex)
            {
                // Exceptions are logged, and construction continues so the Loaded handler is still
                // attached.
                LogUtility.LogEx(ex);
            }

            Loaded += Form_Loaded;
        }

        /// <summary>
        /// Shows the station controls for the alignment striping method and the point controls otherwise.
        /// </summary>
        private void SetAlignmentRelatedControlsVisibility()
        {
            // Named XAML elements are null until InitializeComponent has connected them, and this
            // guard turns the method into a no-op in that window.
            if (ExpanderControlPointsDWG == null)
                return;

            // For the alignment method, the curve comes from the alignment, so the station rows
            // are shown, the drawing point rows are collapsed, and entity selection is disabled.
            if (StripeUtility.StripingMethodAlignment)
            {
                StartStationLabel.Visibility = System.Windows.Visibility.Visible;
                StartStationBorder.Visibility = System.Windows.Visibility.Visible;
                SelStartStationBorder.Visibility = System.Windows.Visibility.Visible;
                EndStationLabel.Visibility = System.Windows.Visibility.Visible;
                EndStationBorder.Visibility = System.Windows.Visibility.Visible;
                SelEndStationBorder.Visibility = System.Windows.Visibility.Visible;
                StartPointDWGLabel.Visibility = System.Windows.Visibility.Collapsed;
                StartPointDWGBorder.Visibility = System.Windows.Visibility.Collapsed;
                SelStartPointDWGBorder.Visibility = System.Windows.Visibility.Collapsed;
                EndPointDWGLabel.Visibility = System.Windows.Visibility.Collapsed;
                EndPointDWGBorder.Visibility = System.Windows.Visibility.Collapsed;
                SelEndPointDWGBorder.Visibility = System.Windows.Visibility.Collapsed;
                ButtonSelectEntityDWG.IsEnabled = false;
                LabelElementValueDWG.IsEnabled = false;
                LabelElementDWG.IsEnabled = false;
                ExpanderControlPoints.Visibility = System.Windows.Visibility.Collapsed;
            }
            else
            {
                // In the other methods the roles swap. ExpanderControlPoints is not changed here,
                // so it keeps the collapsed state set in the constructor.
                StartStationLabel.Visibility = System.Windows.Visibility.Collapsed;
                StartStationBorder.Visibility = System.Windows.Visibility.Collapsed;
                SelStartStationBorder.Visibility = System.Windows.Visibility.Collapsed;
                EndStationLabel.Visibility = System.Windows.Visibility.Collapsed;
                EndStationBorder.Visibility = System.Windows.Visibility.Collapsed;
                SelEndStationBorder.Visibility = System.Windows.Visibility.Collapsed;
                StartPointDWGLabel.Visibility = System.Windows.Visibility.Visible;
                StartPointDWGBorder.Visibility = System.Windows.Visibility.Visible;
                SelStartPointDWGBorder.Visibility = System.Windows.Visibility.Visible;
                EndPointDWGLabel.Visibility = System.Windows.Visibility.Visible;
                EndPointDWGBorder.Visibility = System.Windows.Visibility.Visible;
                SelEndPointDWGBorder.Visibility = System.Windows.Visibility.Visible;
                ButtonSelectEntityDWG.IsEnabled = true;
                LabelElementValueDWG.IsEnabled = true;
                LabelElementDWG.IsEnabled = true;
            }
        }

        /// <summary>
        /// Event is raised after the layout rounding has been calculated.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void Form_Loaded(object sender, RoutedEventArgs e)
        {
        }

        /// <summary>
        /// Open me with a specified pay item.
        /// </summary>
        /// <param name="payItemNumber"></param>
        private void InitFromPayItemNumber(string payItemNumber)
        {
            // A null number means the caller wants no preselection.
            if (payItemNumber == null)
                return;

            // An unknown pay item number is ignored without a message.
            var payItem = this.PayitemDatabase.GetPayItem(payItemNumber);
            if (payItem == null)
                return;

            var stripe00 = new PavementMarking(payItem);
            // The pay item is wrapped as a PavementMarking and recorded in the slot 0 history.
            mainuserform.AddPavementMarkingHistory(mainuserform.HistoryType.stripe00, stripe00);

            Program.settings.SaveSettings();
            Program.settings.LoadSettings();
            // Passing true selects index 1, the first history entry after the blank placeholder.
            UpdateStripingComboBox(ComboBoxStripe00, Program.settings.StripePayItemHistory00, true);
        }

        /// <summary>
        /// Verifies whether the striping method is selected and return if VerifyStripingMethod is true or false
        /// </summary>
        /// <returns></returns>
        private bool VerifyStripingMethod()
        {
            // The method is judged by the combo's displayed text, so an empty text counts as no
            // method.
            if (string.IsNullOrEmpty(ComboStripingMethod.Text))
            {
                Active.InfoMessage("Select a striping method and try again.");
                return false;
            }

            return true;
        }

        /// <summary>
        /// Only the item count is checked, not the selected entry. The button's Content is inserted
        /// into the message so the user can tell which slot failed.
        /// </summary>
        private bool VerifyPayItemSelection(ComboBox comboBox, Button button)
        {
            if (comboBox.Items.Count == 0)
            {
                Active.InfoMessage(string.Format("Select {0} pay item and try again.", button.Content));
                return false;
            }

            return true;
        }

        /// <summary>
        /// An unticked optional slot passes without inspection; a ticked one must pass
        /// VerifyPayItemSelection.
        /// </summary>
        private bool VerifySelection(ComboBox comboBox, Button button, CheckBox checkBox)
        {
            if (checkBox.IsChecked.GetValueOrDefault())
                return VerifyPayItemSelection(comboBox, button);

            return true;
        }

        /// <summary>
        /// Resolves a slot by matching the combo's text against that slot's history. When nothing
        /// matches, Program.InitializeStripes runs and the user sees the slot's button caption in
        /// the message.
        /// </summary>
        private bool CreateStripe(ref PavementMarking stripe, 
                                  List<PavementMarking> stripePayItemHistory,
                                  ComboBox comboBox, 
                                  Button button)
        {
            stripe = PavementMarking.GetPavementMarkingFromName(stripePayItemHistory,comboBox.Text);
            if (stripe == null)
            {
                Program.InitializeStripes();

                Active.InfoMessage(string.Format("Failed to locate definition of pay item: {0}", button.Content));
                return false;
            }

            return true;
        }

        /// <summary>
        /// The optional-slot overload succeeds without touching the ref argument when its check box
        /// is unticked.
        /// </summary>
        private bool CreateStripe(ref PavementMarking stripe, 
                                  List<PavementMarking> stripePayItemHistory,
                                  ComboBox comboBox, 
                                  Button button, CheckBox checkBox)
        {
            if (checkBox.IsChecked.GetValueOrDefault())
                return CreateStripe(ref stripe, stripePayItemHistory, comboBox, button);

            return true;
        }

        private void ComboStripingMethod_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // SelectionChanged can fire while InitializeComponent applies the XAML selection,
            // before the rest of the control is ready.
            if (!IsInitialized)
                return;

            // if the striping method is not equal to element-point then set User Point Buffer to false
            if (!StripeUtility.StripingMethodElementPoints)
                Settings.Default.userPointBuffer = false;

            // The spacing tooltip describes the perpendicular method's end point distance or, for
            // the other methods, the inside offset.
            if (StripeUtility.StripingMethodDrawPerpendicular)
                tbStripeSpacing00.ToolTip = "Distance from selected entity to end point of perpendicular lines.";
            else
                tbStripeSpacing00.ToolTip = "Distance from selected entity to inside position.";
            
            // Switching method discards the alignment, curve, picked points and station text, so
            // nothing chosen under the previous method is reused.
            selAlignment = null;
            curveEntity1 = null;
            Settings.Default.userStripeElementId = string.Empty;
            Settings.Default.userStripeStartPoint = string.Empty;
            Settings.Default.userStripeEndPoint = string.Empty;
            // Setting SelectedIndex raises AlignmentComboBox_SelectionChanged synchronously, which
            // can assign selAlignment and station text. The two station lines that follow then
            // clear the stations again.
            AlignmentComboBox.SelectedIndex = 0;
            Settings.Default.userStartStation = string.Empty;
            Settings.Default.userEndStation = string.Empty;
            // Visibility is reapplied for the new method after the state has been cleared.
            SetAlignmentRelatedControlsVisibility();
        }
        

        /// <summary>
        /// The check applies to every striping method, freeform included, and passes for any index
        /// of 0 or more.
        /// </summary>
        private bool VerifyAlignment()
        {
            if (AlignmentComboBox.SelectedIndex >= 0)
                return true;

            Active.InfoMessage("Set alignment before drawing stripe");
            return false;
        }

        /// <summary>
        /// Draws the stripes with the selected pay items and striping method.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
#pragma warning disable RCS1163 // Unused parameter.
        private void ButtonDrawStripes_Click(object sender, RoutedEventArgs e)
#pragma warning restore RCS1163 // Unused parameter.
        {
            try
            {
                // The clicked button is passed to GetOffsetDistanceFromPointToCurve later in this
                // handler.
                var button = (Button) sender;
                if (button == null)
                    return;

                // Validation runs in a fixed order: alignment, method, slot selections, slot
                // resolution, and then the method-specific station checks.
                if (!VerifyAlignment())
                    return;

                if (!VerifyStripingMethod())
                    return;

                Program.InitializeStripes();
                // Slot 0 is mandatory and slots 1 to 5 are checked only when ticked. The ||
                // operator stops at the first failing slot, so the user sees that slot's message
                // and then this error box.
                if (   !VerifyPayItemSelection(ComboBoxStripe00, ButtonSelectStripe00)
                    || !VerifySelection(ComboBoxStripe01, ButtonSelectStripe01, CheckBoxStripe01)
                    || !VerifySelection(ComboBoxStripe02, ButtonSelectStripe02, CheckBoxStripe02)
                    || !VerifySelection(ComboBoxStripe03, ButtonSelectStripe03, CheckBoxStripe03)
                    || !VerifySelection(ComboBoxStripe04, ButtonSelectStripe04, CheckBoxStripe04)
                    || !VerifySelection(ComboBoxStripe05, ButtonSelectStripe05, CheckBoxStripe05))
                {
                    MessageBox.Show("Insufficient stripe data entered.", "Error",
                        MessageBoxButton.OK,
                        MessageBoxImage.Error);
                    return;
                }

                // Each CreateStripe call writes into the shared Program.Stripe field through ref,
                // and again the first slot that fails ends the chain.
                if (   !CreateStripe(ref Program.Stripe00, Program.settings.StripePayItemHistory00, ComboBoxStripe00, ButtonSelectStripe00)
                    || !CreateStripe(ref Program.Stripe01, Program.settings.StripePayItemHistory01, ComboBoxStripe01, ButtonSelectStripe01, CheckBoxStripe01)
                    || !CreateStripe(ref Program.Stripe02, Program.settings.StripePayItemHistory02, ComboBoxStripe02, ButtonSelectStripe02, CheckBoxStripe02)
                    || !CreateStripe(ref Program.Stripe03, Program.settings.StripePayItemHistory03, ComboBoxStripe03, ButtonSelectStripe03, CheckBoxStripe03)
                    || !CreateStripe(ref Program.Stripe04, Program.settings.StripePayItemHistory04, ComboBoxStripe04, ButtonSelectStripe04, CheckBoxStripe04)
                    || !CreateStripe(ref Program.Stripe05, Program.settings.StripePayItemHistory05, ComboBoxStripe05, ButtonSelectStripe05, CheckBoxStripe05))
                {
                    MessageBox.Show("Insufficient stripe data entered.", "Error",
                        MessageBoxButton.OK,
                        MessageBoxImage.Error);
                    return;
                }

                // Slot 0 is assigned unconditionally, while slots 1 to 5 are assigned only when
                // ticked. An unticked slot keeps whatever value its Program field already had.
                Program.Stripe00 = PavementMarking.GetPavementMarkingFromName(Program.settings.StripePayItemHistory00, ComboBoxStripe00.Text);

                if (CheckBoxStripe01.IsChecked.GetValueOrDefault())
                {
                    Program.Stripe01 = PavementMarking.GetPavementMarkingFromName
                        (Program.settings.StripePayItemHistory01, ComboBoxStripe01.Text);
                }
                if (CheckBoxStripe02.IsChecked.GetValueOrDefault())
                {
                    Program.Stripe02 = PavementMarking.GetPavementMarkingFromName(Program.settings.StripePayItemHistory02, ComboBoxStripe02.Text);
                }
                if (CheckBoxStripe03.IsChecked.GetValueOrDefault())
                {
                    Program.Stripe03 = PavementMarking.GetPavementMarkingFromName(Program.settings.StripePayItemHistory03, ComboBoxStripe03.Text);
                }
                if (CheckBoxStripe04.IsChecked.GetValueOrDefault())
                {
                    Program.Stripe04 = PavementMarking.GetPavementMarkingFromName(Program.settings.StripePayItemHistory04, ComboBoxStripe04.Text);
                }
                if (CheckBoxStripe05.IsChecked.GetValueOrDefault())
                {
                    Program.Stripe05 = PavementMarking.GetPavementMarkingFromName(Program.settings.StripePayItemHistory05, ComboBoxStripe05.Text);
                }

                if (StripeUtility.StripingMethodAlignment)
                {
                    // The alignment method needs an alignment plus both station strings before any
                    // geometry work starts.
                    if (selAlignment == null || string.IsNullOrEmpty(Settings.Default.userStartStation) || string.IsNullOrEmpty(Settings.Default.userEndStation))
                    {
                        MessageBox.Show("Striping method Alignment requires selection of an Alignment, start station, and end station.", "Error", MessageBoxButton.OK, MessageBoxImage.Error);
                        return;
                    }
                }

                if (StripeUtility.StripingMethodAlignment)
                {
                    bool isValidStartStation;
                    // ValidStation judges the typed station against the alignment. On failure, the
                    // message quotes the alignment's own start and end stations as the allowed
                    // range.
                    if (!AlignmentUtility.ValidStation(selAlignment, Settings.Default.userStartStation, out isValidStartStation))
                    {
                        MessageBox.Show("Start station must be between " + AlignmentUtility.GetStartStation(selAlignment) + " and " + AlignmentUtility.GetEndStation(selAlignment), "Error", MessageBoxButton.OK, MessageBoxImage.Error);
                        return;
                    }
                }

                if (StripeUtility.StripingMethodAlignment)
                {
                    bool isValidEndStation;
                    // The end station goes through the same range check as the start station.
                    if (!AlignmentUtility.ValidStation(selAlignment, Settings.Default.userEndStation, out isValidEndStation))
                    {
                        MessageBox.Show("End station must be between " + AlignmentUtility.GetStartStation(selAlignment) + " and " + AlignmentUtility.GetEndStation(selAlignment), "Error", MessageBoxButton.OK, MessageBoxImage.Error);
                        return;
                    }
                }

                // These three methods draw along a base curve; freeform draws through its own jig
                // instead.
                if (StripeUtility.StripingMethodElementPoints || StripeUtility.StripingMethodDrawPerpendicular || StripeUtility.StripingMethodAlignment)
                {
                    Curve tempCurveEntity1 = null;
                    string tempElement = "";

                    // if we don't have a curve object from the AutoCAD UI then let's get one from the dialog option
                    if (curveEntity1 == null)
                    {
                        bool alignmentSelected = false;

                        // If no curve was chosen in the panel, the user is prompted in the
                        // drawing. The alignment method asks for an alignment, and the others
                        // accept any entity, and both prompts may also set selAlignment by ref.
                        if (StripeUtility.StripingMethodAlignment)
                            StripingUtilityDWG.PromptUserForAlignment(ref tempCurveEntity1, ref selAlignment, ref tempElement, ref alignmentSelected);
                        else
                            StripingUtilityDWG.PromptUserForEntity(ref tempCurveEntity1, ref selAlignment, ref tempElement);

                        // A cancelled or failed prompt leaves no curve, and the handler ends
                        // without a message.
                        if (tempCurveEntity1 == null)
                        {
                            // Do nothing.
                            return;
                        }

                        curveEntity1 = tempCurveEntity1;
                        // By default the whole curve is used, from its start point to its end
                        // point.
                        userSelectedStartPoint = curveEntity1.StartPoint;
                        userSelectedEndPoint = curveEntity1.EndPoint;

                        StripingUtilityDWG.UpdateFirstUserControlValues(tempElement);
                        // The first-control values and the point fields are refreshed to describe
                        // the newly chosen curve.
                        StripingUtilityDWG.FormatPointFieldContent(selAlignment, curveEntity1);
                    }
                    if (StripeUtility.StripingMethodAlignment)
                    {
                        // The buffer flag and the two buffer lengths are set only for the
                        // alignment method. The arguments pair the user's start station with the
                        // alignment's start, and the alignment's end with the user's end.
                        Settings.Default.userPointBuffer = true;
                        //These are two of the three values that need to be supplied to DrawStripping object called below
                        Settings.Default.userStripeStartBuffer = AlignmentUtility.DistanceBetweenStationsStart(Settings.Default.userStartStation,
                            AlignmentUtility.GetStartStation(selAlignment));
                        Settings.Default.userStripeEndBuffer = AlignmentUtility.DistanceBetweenStationsEnd(AlignmentUtility.GetEndStation(selAlignment),
                            Settings.Default.userEndStation);
                    }
                    // The offset distance depends on the clicked button and the curve; labelPoint
                    // receives the point where the label will be placed.
                    double distance = StripingUtilityDWG.GetOffsetDistanceFromPointToCurve(button, curveEntity1, out var labelPoint);

                    string alignmentName = string.Empty;

                    // The alignment name is taken from the combo's text only when an alignment is
                    // known; otherwise DrawStriping receives an empty name.
                    if (selAlignment != null)
                    {
                        alignmentName = AlignmentComboBox.Text;
                    }

                    var drawStriping = new DrawStriping(curveEntity1, distance, labelPoint, alignmentName);
                    // Six empty polylines, matching the six stripe slots, are passed by ref so
                    // AddToDrawing can work on them or replace the list.
                    var ListPlines = new List<Polyline> { new Polyline(), new Polyline(), new Polyline(), new Polyline(), new Polyline() , new Polyline() };

                    //userSelectedStartPoint and userSelectedEndPoint are information used in either draw perpendicular or elements and point striping methods.
                    //They are not used in the freeform method
                    drawStriping.AddToDrawing(ref ListPlines, userSelectedStartPoint, userSelectedEndPoint);

                }
                else if (StripeUtility.StripingMethodFreeform)
                {
                   // The freeform jig needs no base curve, alignment or offset from this panel.
                   FreeformStripe.RunFreeformStripeJig();
                }
                // After a drawing pass, each of the six control lists is emptied if it exists and
                // has items. A prompt cancelled earlier returns before this point and skips the
                // clearing.
                if (Program.StripingControlList0 != null && Program.StripingControlList0.Any())
                    Program.StripingControlList0.Clear();

                if (Program.StripingControlList1 != null && Program.StripingControlList1.Any())
                    Program.StripingControlList1.Clear();

                if (Program.StripingControlList2 != null && Program.StripingControlList2.Any())
                    Program.StripingControlList2.Clear();

                if (Program.StripingControlList3 != null && Program.StripingControlList3.Any())
                    Program.StripingControlList3.Clear();

                if (Program.StripingControlList4 != null && Program.StripingControlList4.Any())
                    Program.StripingControlList4.Clear();

                if (Program.StripingControlList5 != null && Program.StripingControlList5.Any())
                    Program.StripingControlList5.Clear();
            }
#pragma warning disable 168
            catch (System.Exception ex)
#pragma warning restore 168
            {
                // Any failure during drawing is only logged; the user sees no dialog for it.
                LogUtility.LogEx(ex);
            }
        }

        /// <summary>
        /// Selecting the stripe for the stripe history.
        /// </summary>
        /// <param name="historyType"></param>
        /// <param name="comboBoxStripe"></param>
        /// <param name="stripePayItemHistory"></param>
        private void SelectStripe(mainuserform.HistoryType historyType, ComboBox comboBoxStripe, List<PavementMarking> stripePayItemHistory)
        {
            try
            {
                // The database window is modal, and only a true DialogResult leads to any change
                // in history.
                var window = new PayItemDatabaseWindow();
                window.ShowDialog();
                if (window.DialogResult.GetValueOrDefault())
                {
                    // SelectedPayItem2 is wrapped as a PavementMarking and recorded under the
                    // slot's history type.
                    var pavementMarking = new PavementMarking(window.SelectedPayItem2);
                    mainuserform.AddPavementMarkingHistory(historyType, pavementMarking);

                    Program.settings.SaveSettings();
                    Program.settings.LoadSettings();

                    // The combo is refilled from the reloaded list, and index 1 is selected, which
                    // is the first entry after the placeholder.
                    UpdateStripingComboBox(comboBoxStripe, stripePayItemHistory, true);
                }
            }
            catch (System.Exception ex)
            {
                LogUtility.LogEx(ex);
            }
        }               

        /// <summary>
        /// Override of select stripe 0 event.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
#pragma warning disable RCS1163 // Unused parameter.
        private void ButtonSelectStripe00_Click(object sender, RoutedEventArgs e)
#pragma warning restore RCS1163 // Unused parameter.
        {
            // Each handler must pass a history type, combo and history list for the same slot. A
            // mismatch would record in one history but refill the combo from another.
            SelectStripe(mainuserform.HistoryType.stripe00, ComboBoxStripe00, Program.settings.StripePayItemHistory00);
        }

        /// <summary>
        /// Override of select stripe 1 event.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
#pragma warning disable RCS1163 // Unused parameter.
        private void ButtonSelectStripe01_Click(object sender, RoutedEventArgs e)
#pragma warning restore RCS1163 // Unused parameter.
        {
            SelectStripe(mainuserform.HistoryType.stripe01, ComboBoxStripe01, Program.settings.StripePayItemHistory01);
        }

        /// <summary>
        /// Override of stripe 2 event.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
#pragma warning disable RCS1163 // Unused parameter.
        private void ButtonSelectStripe02_Click(object sender, RoutedEventArgs e)
#pragma warning restore RCS1163 // Unused parameter.
        {
            SelectStripe(mainuserform.HistoryType.stripe02, ComboBoxStripe02, Program.settings.StripePayItemHistory02);
        }

        /// <summary>
        /// Override of stripe 3 event.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
#pragma warning disable RCS1163 // Unused parameter.
        private void ButtonSelectStripe03_Click(object sender, RoutedEventArgs e)
#pragma warning restore RCS1163 // Unused parameter.
        {
            SelectStripe(mainuserform.HistoryType.stripe03, ComboBoxStripe03, Program.settings.StripePayItemHistory03);
        }

        /// <summary>
        /// Override of  stripe 4 event.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
#pragma warning disable RCS1163 // Unused parameter.
        private void ButtonSelectStripe04_Click(object sender, RoutedEventArgs e)
#pragma warning restore RCS1163 // Unused parameter.
        {
            SelectStripe(mainuserform.HistoryType.stripe04, ComboBoxStripe04, Program.settings.StripePayItemHistory04);
        }

        /// <summary>
        /// Override of stripe 5 event.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
#pragma warning disable RCS1163 // Unused parameter.
        private void ButtonSelectStripe05_Click(object sender, RoutedEventArgs e)
#pragma warning restore RCS1163 // Unused parameter.
        {
            SelectStripe(mainuserform.HistoryType.stripe05, ComboBoxStripe05, Program.settings.StripePayItemHistory05);
        }

        /// <summary>
        /// Fills a marker combo with a NonePayItem entry at the top, followed by the given pay
        /// items, and leaves nothing selected.
        /// </summary>
        public void UpdateMarkerComboBox(ComboBox comboBoxMarker, List<PayItem> payItems)
        {
            comboBoxMarker.Items.Clear();

            // Add a clear pseudo-payitem.
            comboBoxMarker.Items.Add(new NonePayItem());

            foreach (PayItem payItem in payItems)
            {
               
                comboBoxMarker.Items.Add(payItem);
            }

            comboBoxMarker.SelectedIndex = -1;
        }

        /// <summary>
        /// Updates the stripe combo box's to the pavement marking.
        /// </summary>
        /// <param name="comboBoxStriping"></param>
        /// <param name="stripePayItemHistory"></param>
        /// <param name="pavementMarking"></param>
        public void UpdateStripingComboBox(ComboBox comboBoxStriping, List<PavementMarking> stripePayItemHistory,
                                           PavementMarking pavementMarking)
        {
            // This overload adds no blank placeholder. After a stripe pick, the combo holds only
            // the history entries until the bool overload refills it.
            comboBoxStriping.Items.Clear();

            foreach (PavementMarking pavementMarkingHistory in stripePayItemHistory) 
                comboBoxStriping.Items.Add(pavementMarkingHistory);

            // The loop looks for the history entry whose pay item Id equals the picked one. If
            // none matches, nothing is selected, because Clear has reset the selection.
            foreach (object item in comboBoxStriping.Items)
            {
                PavementMarking payMarking = item as PavementMarking;
                if (payMarking == null)
                {
                    break;
                }
                // The static string.Equals treats two null Ids as equal, but the member chain
                // needs pavementMarking and its PavementPayItem to be non-null.
                if (string.Equals(pavementMarking.PavementPayItem.attributes.Id, payMarking.PavementPayItem.attributes.Id))
                {
                    comboBoxStriping.SelectedItem = item;
                    break;
                }
            }
        }

        /// <summary>
        /// Updates the stripe combo box to the history data.
        /// </summary>
        /// <param name="comboBoxStriping"></param>
        /// <param name="stripePayItemHistory"></param>
        public void UpdateStripingComboBox(ComboBox comboBoxStriping, List<PavementMarking> stripePayItemHistory, bool isFromSelect=false)
        {
            comboBoxStriping.Items.Clear();
            // The placeholder has an empty PayitemDisplay, so index 0 shows as a blank row meaning
            // no pay item.
            PavementMarking pvmNone=new PavementMarking();
            pvmNone.PayitemDisplay = "";
            comboBoxStriping.Items.Add(pvmNone);
            foreach (PavementMarking pavementMarking in stripePayItemHistory) comboBoxStriping.Items.Add(pavementMarking);
            // From a selection, index 1 is chosen when the history has at least one entry. With an
            // empty history the count is 1, so the code falls through to index 0, the placeholder.
            if (isFromSelect)
            {
                if (comboBoxStriping.Items.Count > 1)
                {
                    comboBoxStriping.SelectedIndex = 1;
                    return;
                }
            }
            if (comboBoxStriping.Items.Count > 0) comboBoxStriping.SelectedIndex = 0;
        }

        /// <summary>
        /// Updates the GUI entity controls to the orientation of the App GUI (If this is not in the GUI we can remove this).
        /// </summary>
        /// <param name="curve"></param>
        private void ChangeEntityControlsInGUI(Curve curve)
        {
            // The "0.##" format keeps up to two decimals and drops trailing zeros: 12.3456 becomes
            // "12.35" and 5.0 becomes "5". The decimal separator follows the current culture.
            string startPointText =
                string.Format("({0}, {1}, {2})",
                    curve.StartPoint.X.ToString("0.##"),						  
                    curve.StartPoint.Y.ToString("0.##"),						  
                    curve.StartPoint.Z.ToString("0.##"));

            string endPointText =
                string.Format("({0}, {1}, {2})",
                    curve.EndPoint.X.ToString("0.##"),
                    curve.EndPoint.Y.ToString("0.##"),
                    curve.EndPoint.Z.ToString("0.##"));

            // The bound start and end point fields show the full extent of the chosen curve.
            Settings.Default.userStripeStartPoint = startPointText;
            Settings.Default.userStripeEndPoint = endPointText;
        }

        /// <summary>
        /// The curve entity which stripe will be constructed. > Entity Selection...
        /// </summary>
        private Curve curveEntity1 { get; set; }

        /// <summary>
        /// Start point provided by user, used to refine direction for straight elements.
        /// </summary>
        private Point3d userSelectedStartPoint { get; set; }

        /// <summary>
        /// Endpoint provided by user, used to refine direction for straight elements.
        /// </summary>
        private Point3d userSelectedEndPoint { get; set; }
        
        /// <summary>
        /// Override of the start select event.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
#pragma warning disable RCS1163 // Unused parameter.
        private void ButtonSelectEntity_Click(object sender, RoutedEventArgs e)
#pragma warning restore RCS1163 // Unused parameter.
        {
            // Same entity prompt as the draw button uses for non-alignment methods; a cancelled
            // prompt changes nothing.
            Curve tempCurveEntity1 = null;
            string tempElement = "";

            StripingUtilityDWG.PromptUserForEntity(ref tempCurveEntity1, ref selAlignment, ref tempElement);
            if (tempCurveEntity1 == null)
            {
                // Do nothing.
                return;
            }

            curveEntity1 = tempCurveEntity1;
            userSelectedStartPoint = curveEntity1.StartPoint;
            // Picking a new entity resets the start and end points to the curve's own ends,
            // discarding points picked earlier.
            userSelectedEndPoint = curveEntity1.EndPoint;
            StripingUtilityDWG.UpdateFirstUserControlValues(tempElement);
            ChangeEntityControlsInGUI(tempCurveEntity1);
            
            // If the prompt also produced an alignment, the combo text is brought into line with
            // it.
            if (selAlignment != null)
            {
                SetAlignmentComboBox(selAlignment);
            }
        }        

        /// <summary>
        /// Override of user controlled event.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
#pragma warning disable RCS1163 // Unused parameter.
        private void UserControl_Loaded(object sender, RoutedEventArgs e)
#pragma warning restore RCS1163 // Unused parameter.
        {
            //Element Label            
            LabelElement.Content = "Entity:";
        }       

        /// <summary>
        /// Updates the GUI with bool of check marker as opposed to just an integer stream.
        /// </summary>
        /// <param name="comboBoxStriping"></param>
        private void UpdateComboBoxForActiveStatus(ComboBox comboBoxStriping)
        {
            // Ticking or unticking a slot resets its combo to index 0, which is the blank
            // placeholder when the combo was filled by the bool overload.
            if (!IsInitialized)
                return;

            if (comboBoxStriping.Items.Count > 0)
                comboBoxStriping.SelectedIndex = 0;
        }

#pragma warning disable RCS1163 // Unused parameter.
        /// <summary>
        /// Only slots 1 to 5 have check boxes; slot 0 is always required by the draw button.
        /// </summary>
        private void CheckBoxStripe01_Click(object sender, RoutedEventArgs e)
#pragma warning restore RCS1163 // Unused parameter.
        {
            UpdateComboBoxForActiveStatus(ComboBoxStripe01);
        }

#pragma warning disable RCS1163 // Unused parameter.
        private void CheckBoxStripe02_Click(object sender, RoutedEventArgs e)
#pragma warning restore RCS1163 // Unused parameter.
        {
            UpdateComboBoxForActiveStatus(ComboBoxStripe02);
        }

#pragma warning disable RCS1163 // Unused parameter.
        private void CheckBoxStripe03_Click(object sender, RoutedEventArgs e)
#pragma warning restore RCS1163 // Unused parameter.
        {
            UpdateComboBoxForActiveStatus(ComboBoxStripe03);
        }

#pragma warning disable RCS1163 // Unused parameter.
        private void CheckBoxStripe04_Click(object sender, RoutedEventArgs e)
#pragma warning restore RCS1163 // Unused parameter.
        {
            UpdateComboBoxForActiveStatus(ComboBoxStripe04);
        }

#pragma warning disable RCS1163 // Unused parameter.
        private void CheckBoxStripe05_Click(object sender, RoutedEventArgs e)
#pragma warning restore RCS1163 // Unused parameter.
        {
            UpdateComboBoxForActiveStatus(ComboBoxStripe05);
        }

        /// <summary>
        /// Returns null for an empty number, an empty description, a missing database or an unknown
        /// pay item. Otherwise it looks up by both number and description and wraps the result.
        /// </summary>
        private PavementMarking GetPavementMarking(string payItemNumber, string payItemDescription)
        {
            if (string.IsNullOrEmpty(payItemNumber))
                return null;

            if (string.IsNullOrEmpty(payItemDescription))
                return null;

            if (this.PayitemDatabase == null)
                return null;

            var payItem = this.PayitemDatabase.GetPayItem(payItemNumber, payItemDescription);
            if (payItem == null)
                return null;

            return new PavementMarking(payItem);
        }

        private bool SelectStripePaymentMarking(ref PavementMarking pavementMarking)
        {
            // The ref argument is set to null first, so every false return leaves the caller with
            // no marking.
            pavementMarking = null;

            // The transaction is disposed without Commit, which in AutoCAD aborts it.
            using (Transaction trans = Active.Database.TransactionManager.StartTransaction())
            {
                //The objective of this method is to zero in on a given entity but if the entity is invalid during the PromptForSelection then this will a contain a null object.
                var selectedStripeSection = PlaceBlockGroupCore::Common.PromptForEntityEndingEventHandler.GetEntity(Active.Document, trans, "Select a stripe.");
                //If for some reason that is null then moving forward to what is now the else statement
                if (selectedStripeSection == null)
                {
                    Active.InfoMessage("No entity selected, or selected entity could not be processed.");
                    return false;
                }
                else
                {
                    // Only curve entities can be stripes; anything else is rejected with its own
                    // message.
                    var curveEntity = selectedStripeSection.SelectedObject as Curve;
                    if (curveEntity == null)
                    {
                        Active.InfoMessage("Selected entity could not be converted to curve.");
                        return false;
                    }

                    // The wrapper is built from the curve's ObjectId, and IsValid false means the
                    // entity does not carry stripe data.
                    var pavementMarkingEntity = new PavmentMarkingEntity(curveEntity.Id);
                    if (!pavementMarkingEntity.IsValid)
                    {
                        Active.InfoMessage("Selected entity was not a stripe.");
                        return false;
                    }

                    // This returns true only when the stripe's pay item is found in the database.
                    pavementMarking = GetPavementMarking(pavementMarkingEntity.PayItem, pavementMarkingEntity.Description);
                    if (pavementMarking == null)
                    {
                        Active.InfoMessage("Pay item of the selected stripe was not found in the pay item database.");
                        return false;
                    }
                    return true;
                }
            }
        }

#pragma warning disable RCS1163 // Unused parameter.
        /// <summary>
        /// Picking an existing stripe copies its pay item into this slot's history and selects it
        /// by Id. A failed pick shows a second "No stripe selected." message after the specific
        /// reason.
        /// </summary>
        private void ButtonPickStripe00_Click(object sender, RoutedEventArgs e)
#pragma warning restore RCS1163 // Unused parameter.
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
                Active.InfoMessage("No stripe selected.");
            }
        }

#pragma warning disable RCS1163 // Unused parameter.
        private void ButtonPickStripe01_Click(object sender, RoutedEventArgs e)
#pragma warning restore RCS1163 // Unused parameter.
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

#pragma warning disable RCS1163 // Unused parameter.
        private void ButtonPickStripe02_Click(object sender, RoutedEventArgs e)
#pragma warning restore RCS1163 // Unused parameter.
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

#pragma warning disable RCS1163 // Unused parameter.
        private void ButtonPickStripe03_Click(object sender, RoutedEventArgs e)
#pragma warning restore RCS1163 // Unused parameter.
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

#pragma warning disable RCS1163 // Unused parameter.
        private void ButtonPickStripe04_Click(object sender, RoutedEventArgs e)
#pragma warning restore RCS1163 // Unused parameter.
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

#pragma warning disable RCS1163 // Unused parameter.
        private void ButtonPickStripe05_Click(object sender, RoutedEventArgs e)
#pragma warning restore RCS1163 // Unused parameter.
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

        /// <summary>
        /// Only the alignment method uses stations, and for other methods this method changes
        /// nothing.
        /// </summary>
        private void InitializeStationControls()
        {
            //if st method is alignment, then assign start and end stations
            if (!StripeUtility.StripingMethodAlignment)
                return;

            // With no alignment, both stations are blanked. With one, they span its full length,
            // the buffer flag is turned off, and both buffers are zeroed.
            if (selAlignment == null)
            {
                Settings.Default.userStartStation = string.Empty;
                Settings.Default.userEndStation = string.Empty;
            }
            else
            {
                Settings.Default.userStartStation = AlignmentUtility.GetStartStation(selAlignment);
                Settings.Default.userEndStation = AlignmentUtility.GetEndStation(selAlignment);
                Settings.Default.userPointBuffer = false;
                Settings.Default.userStripeStartBuffer = 0.0;
                Settings.Default.userStripeEndBuffer = 0.0;
            }
        }       

        /// <summary>
        /// Sets the alignment combo box text to the name of the alignment.
        /// </summary>
        private void SetAlignmentComboBox(Alignment alignment)
        {
            var itemsSource = new List<string>();
            foreach (var item in AlignmentComboBox.Items)
                itemsSource.Add(item.ToString());

            // Only the combo's displayed text is changed here; selAlignment is set by the callers.
            AlignmentComboBox.Text = alignment.Name;
        }

        /// <summary>
        /// Stores the selected alignment and updates the alignment combo box and station controls.
        /// </summary>
        /// <param name="alignment"></param>
        private void OnAlignmentSelected(Alignment alignment)
        {
            // A null alignment moves the combo back to index 0. Both branches then recompute the
            // station text.
            selAlignment = alignment;

            if (selAlignment == null)
            {
                AlignmentComboBox.SelectedIndex = 0;
                InitializeStationControls();
            }
            else
            {
                SetAlignmentComboBox(alignment);
                InitializeStationControls();
            }
        }

        /// <summary>
        /// Prompts the user to select the alignment in the drawing.
        /// </summary>
        private void SelectAlignment()
        {
            Curve tempCurveEntity1 = null;
            string tempElement="";
            Alignment alignment = null;
            bool alignmentSelected = false;

            // The prompt reports success through alignmentSelected rather than through a null
            // check on the alignment.
            StripingUtilityDWG.PromptUserForAlignment(ref tempCurveEntity1, ref alignment, ref tempElement, ref alignmentSelected);
            if (alignmentSelected)
            {
                selAlignment = alignment; 
            }
            else
            {
                // On failure, the previous alignment, curve and points are kept.
                Active.InfoMessage("Alignment not selected.");
                return;
            }
            curveEntity1 = tempCurveEntity1;           
            // The whole base curve of the alignment becomes the stripe curve, from end to end.
            userSelectedStartPoint = curveEntity1.StartPoint;
            userSelectedEndPoint = curveEntity1.EndPoint;
            StripingUtilityDWG.UpdateFirstUserControlValues(tempElement);

            if (StripeUtility.StripingMethodAlignment)
            {
                // The "00+00.00" format prints stations in station notation. For example, 1234.5
                // becomes "12+34.50" and 50 becomes "00+50.00".
                Settings.Default.userStartStation = $"{selAlignment.StartingStation:00+00.00}";
                Settings.Default.userEndStation = $"{selAlignment.EndingStation:00+00.00}";
            }

            // OnAlignmentSelected runs InitializeStationControls, which for the alignment method
            // replaces the station strings just written with AlignmentUtility's values and zeroes
            // the buffers.
            OnAlignmentSelected(alignment);
        }

#pragma warning disable RCS1163 // Unused parameter.
        private void ImageRefresh_MouseDown(object sender, System.Windows.Input.MouseButtonEventArgs e)
#pragma warning restore RCS1163 // Unused parameter.
        {
            // The list is reloaded from the drawing, but the previous selection is not restored.
            var alignments = AlignmentUtility.GetAlignments(true);
            AlignmentComboBox.ItemsSource = alignments;
        }

#pragma warning disable RCS1163 // Unused parameter.
        private void ImageAlignment_MouseDown(object sender, System.Windows.Input.MouseButtonEventArgs e)
#pragma warning restore RCS1163 // Unused parameter.
        {
            SelectAlignment();
        }

#pragma warning disable RCS1163 // Unused parameter.
        private void AlignmentComboBox_SelectionChanged(object sender, SelectionChangedEventArgs e)
#pragma warning restore RCS1163 // Unused parameter.
        {
            // Selection changes raised during InitializeComponent are ignored.
            if (!IsInitialized)
                return;

            if (AlignmentComboBox.SelectedItem != null)
            {
                // Items are KeyValuePair<string, Alignment>, and an empty key marks an entry that
                // is not a real alignment, which is skipped.
                var selectedAlignment = (KeyValuePair<string, Alignment>)AlignmentComboBox.SelectedItem;
                if (string.IsNullOrEmpty(selectedAlignment.Key))
                {
                    return;
                }
                selAlignment = selectedAlignment.Value;
                if (StripeUtility.StripingMethodAlignment)
                {
                    // For the alignment method, the alignment's base curve becomes the stripe
                    // curve, and its key is stored as the element id.
                    curveEntity1 = selectedAlignment.Value.BaseCurve;
                    userSelectedStartPoint = curveEntity1.StartPoint;
                    userSelectedEndPoint = curveEntity1.EndPoint;
                    Settings.Default.userStripeElementId = selectedAlignment.Key;
                }

                if (StripeUtility.StripingMethodAlignment)
                {
                    // The format places the '+' before the last two integer digits, so 12345.678
                    // becomes "123+45.68". InitializeStationControls then rewrites both stations
                    // from AlignmentUtility.
                    Settings.Default.userStartStation = $"{selAlignment.StartingStation:00+00.00}";
                    Settings.Default.userEndStation = $"{selAlignment.EndingStation:00+00.00}";
                    InitializeStationControls();
                }
            }
            else if (AlignmentComboBox.SelectionBoxItem != null)
            {
                // We must be on re-draw, so allow them to draw the striping.
                var item = AlignmentComboBox.SelectionBoxItem;
                // When SelectedItem is null, the item still shown in the selection box is used,
                // after a type check, and goes through the same steps as a real selection.
                if (item.GetType() == typeof(KeyValuePair<string, Alignment>))
                {
                    var selectedAlignment = (KeyValuePair<string, Alignment>)item;
                    if (string.IsNullOrEmpty(selectedAlignment.Key))
                    {
                        return;
                    }
                    selAlignment = selectedAlignment.Value;
                    if (StripeUtility.StripingMethodAlignment)
                    {
                        curveEntity1 = selectedAlignment.Value.BaseCurve;
                        userSelectedStartPoint = curveEntity1.StartPoint;
                        userSelectedEndPoint = curveEntity1.EndPoint;
                        Settings.Default.userStripeElementId = selectedAlignment.Key;
                    }

                    if (StripeUtility.StripingMethodAlignment)
                    {
                        Settings.Default.userStartStation = $"{selAlignment.StartingStation:00+00.00}";
                        Settings.Default.userEndStation = $"{selAlignment.EndingStation:00+00.00}";
                        InitializeStationControls();
                    }
                }
            }
        }

        /// <summary>
        /// Opens the log file.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
#pragma warning disable RCS1163 // Unused parameter.
        private void btnOpenLogFolder_Click(object sender, RoutedEventArgs e)
#pragma warning restore RCS1163 // Unused parameter.
        {
            // Opens the log that LogUtility.LogEx writes to.
            LogUtility.OpenLogFile();
        }

        /// <summary>
        /// Get the the message about the user selected point.
        /// </summary>
        /// <param name="selectedPoint"></param>
        /// <returns></returns>
        private string GetSelectedPointMessage(out Point3d selectedPoint)
        {
            // The point is read with reference to the current curve, and the returned text uses
            // the same "0.##" coordinate format as the entity fields.
            selectedPoint = StripingUtilityDWG.ReadPointFromCurve(curveEntity1);

            return string.Format("({0}, {1}, {2})",
                selectedPoint.X.ToString("0.##"),
                selectedPoint.Y.ToString("0.##"),
                selectedPoint.Z.ToString("0.##"));

        }

        /// <summary>
        /// Override of select start event.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
#pragma warning disable RCS1163 // Unused parameter.
        private void ButtonSelectStartPointDWG_Click(object sender, RoutedEventArgs e)
#pragma warning restore RCS1163 // Unused parameter.
        {
            var button = (Button) sender;
            if (button == null)
                return;

            // Picking a point needs a chosen curve first; without one, the click does nothing.
            if (curveEntity1 == null)
                return;

            string startPointText = GetSelectedPointMessage(out Point3d startPoint);
            // The picked point replaces the curve's start point as the start of the stripe.
            userSelectedStartPoint = startPoint;
            Settings.Default.userStripeStartPoint = startPointText;
        }

        /// <summary>
        /// Override of select end event.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
#pragma warning disable RCS1163 // Unused parameter.
        private void ButtonSelectEndPointDWG_Click(object sender, RoutedEventArgs e)
#pragma warning restore RCS1163 // Unused parameter.
        {
            var button = (Button) sender;
            if (button == null)
                return;

            if (curveEntity1 == null)
                return;

            string endPointText = GetSelectedPointMessage(out Point3d endPoint);
            // The picked point replaces the curve's end point as the end of the stripe.
            userSelectedEndPoint = endPoint;
            Settings.Default.userStripeEndPoint = endPointText;
        }

        /// <summary>
        /// Override of Select start station event.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
#pragma warning disable RCS1163 // Unused parameter.
        private void ButtonSelectBeginStaDWG_Click(object sender, RoutedEventArgs e)
#pragma warning restore RCS1163 // Unused parameter.
        {
            var button = (Button) sender;
            if (button == null)
                return;

            // Only curveEntity1 is checked here before the point is read.
            if (curveEntity1 == null)
                return;

            string _ = GetSelectedPointMessage(out Point3d selpoint);
            double station = 0.0;
            double offset = 0.0;
            // StationOffset writes the point's station along selAlignment and its offset from it;
            // only the station is kept.
            selAlignment.StationOffset(selpoint.X, selpoint.Y, ref station, ref offset);
            // Formatted in station notation, for example 250.5 becomes "02+50.50".
            Settings.Default.userStartStation = $"{station:00+00.00}";
        }

        /// <summary>
        ///  Override of the Select the end station.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
#pragma warning disable RCS1163 // Unused parameter.
        private void ButtonSelectEndStaDWG_Click(object sender, RoutedEventArgs e)
#pragma warning restore RCS1163 // Unused parameter.
        {
            var button = (Button) sender;
            if (button == null)
                return;

            if (curveEntity1 == null)
                return;

            string _ = GetSelectedPointMessage(out Point3d selpoint);
            double station = 0.0;
            double offset = 0.0;
            // Same conversion as for the start station, written to the end station field.
            selAlignment.StationOffset(selpoint.X, selpoint.Y, ref station, ref offset);
            Settings.Default.userEndStation = $"{station:00+00.00}";
        }
    }
}
