/*
 * A WPF panel that draws separation stripes along the path midway between two curves picked in the
 * drawing. The user picks a pay item into a combo built from saved history, picks a first and a
 * second entity (a curve or an alignment) and, if wanted, begin and end points on the first one,
 * then chooses an alignment by name. The draw button prompts for any entity still missing, derives
 * a center polyline from the two curves, and passes it to SeparationStripes.DrawByEntity with both
 * curves and the alignment name. The picked curves, the picked alignments and the two points are
 * kept in fields and shared across these handlers.
 */
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.Civil.DatabaseServices;
using Autodesk.Civil.DatabaseServices.Styles;
using PavementMarkingTool.Common;
using PavementMarkingTool.Drawing;
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace PavementMarkingTool
{
    public partial class SeparationControl : UserControl
    {
        /// <summary>
        /// The span of the first entity to stripe. Picking the first entity resets both points to
        /// its ends, and ButtonSelectPoint_Click replaces either one with a point read from that
        /// curve.
        /// </summary>
        private Point3d startpoint { get; set; }
        private Point3d endpoint { get; set; }

        /// <summary>
        /// A null value here means no entity has been picked yet, so the draw button prompts for
        /// one.
        /// </summary>
        private Curve curveEntity1 { get; set; }
        private Curve curveEntity2 { get; set; }
        /// <summary>
        /// Filled by reference through PromptUserForEntity when an alignment is picked. When it is
        /// set, the first curve is rebuilt from the alignment's base curve instead of from the
        /// stored curve.
        /// </summary>
        private Alignment selAlignment1 = null;
        private Alignment selAlignment2 = null;
        /// <summary>
        /// Name source for restoring the combo selection after a refresh.
        /// </summary>
        public Alignment Alignment { get; set; } = null;
        public SeparationControl()
        {
            this.InitializeComponent();
            // XAML bindings resolve against the shared settings object.
            this.DataContext = Program.settings;
            ExpanderSepPointsDWG.Visibility = Visibility.Visible;
            ExpanderControlPoints.Visibility = Visibility.Hidden;
            AlignmentUtility.SetAlignmentNames(AlignmentCombo);
            AlignmentUtility.SetAlignmentComboboxSelection(AlignmentCombo, Properties.Settings.Default.userAlignmentName);
            try
            {
                // Saving and reloading first means SeperatorPayItemHistory is read from freshly
                // loaded settings.
                Program.settings.SaveSettings();
                Program.settings.LoadSettings();
                ComboBoxSeperatorStripe.Items.Clear();
                // A blank placeholder at index 0. Choosing it leaves the combo text empty, and the
                // draw button rejects empty text.
                PavementMarking EmptyPM = new PavementMarking();
                EmptyPM.PayitemDisplay = "";
                ComboBoxSeperatorStripe.Items.Add(EmptyPM);
                foreach (PavementMarking p in Program.settings.SeperatorPayItemHistory)
                    ComboBoxSeperatorStripe.Items.Add(p);
                // The placeholder makes the count at least 1, so the blank entry starts out
                // selected.
                if (ComboBoxSeperatorStripe.Items.Count > 0)
                    ComboBoxSeperatorStripe.SelectedIndex = 0;
            }
            catch (System.Exception ex)
            {
                Program.LogEx(ex);
            }
            this.Loaded += Form_Loaded;
        }
        private void Form_Loaded(object sender, RoutedEventArgs e)
        {
            return;
        }
        private void ButtonAngleByTwoPoints_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Both the transaction and the document lock are disposed by the using blocks
                // below, even when a point prompt throws.
                var trans = Active.Database.TransactionManager.StartTransaction();
                var docLock = Active.Document.LockDocument();
                using (docLock)
                using (trans)
                {
                    var e1 = StripingUtilityDWG.GetPoint(trans, "Select first point");
                    var e2 = StripingUtilityDWG.GetPoint(trans, "Select second point");
                    // Atan2 returns a value from -180 to 180 degrees, and the cast truncates it
                    // toward zero. For example, e1 (0,0) and e2 (0,-5) give -90.
                    var angle = (int)(Math.Atan2(e2.Y - e1.Y, e2.X - e1.X) * 180 / Math.PI);
                    // A negative angle is mapped into 0..359, so -90 becomes 270.
                    if (angle < 0)
                        angle = 360 + angle;
                    Properties.Settings.Default.userSeparationAngle = angle;
                    TextBoxStripeAngle.Text = angle.ToString();
                }
            }
            catch (System.Exception ex)
            {
                Program.LogEx(ex);
            }
        }
        private void ButtonDrawStripes_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                if (ComboBoxSeperatorStripe.Items.Count == 0)
                {
                    Active.InfoMessage("Select pay item and try again.");
                    return;
                }
                // Empty text means the blank placeholder is selected.
                if (ComboBoxSeperatorStripe.Text.Trim().Length == 0)
                {
                    Active.InfoMessage("Select pay item and try again.");
                    return;
                }
                // Finds the pay item by its display text within the separator history.
                Program.iStripe = PavementMarking.GetPavementMarkingFromName(Program.settings.SeperatorPayItemHistory, ComboBoxSeperatorStripe.Text);
                Curve cEntity = null;
                string EntityType = string.Empty;
                // On the first draw, the first entity is prompted for here. Later draws reuse it.
                if (curveEntity1 is null)
                {
                    StripingUtilityDWG.PromptUserForEntity(ref cEntity, ref selAlignment1, ref EntityType);
                    if (cEntity is null)
                    {
                        CleanUpCurveEntities();
                        return;
                    }
                    startpoint = cEntity.StartPoint;
                    endpoint = cEntity.EndPoint;
                    curveEntity1 = cEntity;
                    StripingUtilityDWG.UpdateFirstUserControlValues(EntityType);
                    StripingUtilityDWG.FormatPointFieldContent(selAlignment1, curveEntity1);
                }
                else
                {
                    // On a repeat draw, the first curve is rebuilt as a polyline between
                    // startpoint and endpoint. The source is the alignment's base curve when one
                    // was picked, otherwise the stored curve, which is then replaced by the
                    // result.
                    if (selAlignment1 != null)
                        curveEntity1 = StripingUtilityDWG.CreatePline(selAlignment1.BaseCurve, startpoint, endpoint);
                    else
                        curveEntity1 = StripingUtilityDWG.CreatePline(curveEntity1, startpoint, endpoint);
                }
                // The second entity is prompted for only if it is missing, and it is never trimmed
                // to the points.
                if (curveEntity2 is null)
                {
                    StripingUtilityDWG.PromptUserForEntity(ref cEntity, ref selAlignment2, ref EntityType);
                    if (cEntity is null)
                    {
                        CleanUpCurveEntities();
                        return;
                    }
                    curveEntity2 = cEntity;
                    StripingUtilityDWG.UpdateSecondUserControlValues(EntityType);
                }
                // Catches a failed prompt or a null result from CreatePline.
                if (curveEntity1 is null || curveEntity2 is null)
                {
                    CleanUpCurveEntities();
                    return;
                }
                // The `as` cast gives null for any result that is not a Polyline, which the check
                // below handles the same way as a failure.
                var centerLine = CenterLineBetween2Plines.GetCenterLineCurve(curveEntity1, curveEntity2, selAlignment1) as Polyline;
                if (centerLine is null)
                {
                    Program.Log("Separation: Unable to define center path between curves.");
                    CleanUpCurveEntities();
                    return;
                }
                // SelectedItem is null when no alignment is selected, so the user is asked to
                // select one before drawing.
                if (AlignmentCombo.SelectedItem is null)
                {
                    Active.InfoMessage("Select alignment and try again.");
                    CleanUpCurveEntities();
                    return;
                }
                // The alignment is passed on by its display name, not as an object.
                var alignmentName = AlignmentCombo.SelectedItem.ToString();
                SeparationStripes.DrawByEntity(Program.iStripe, centerLine, curveEntity1, curveEntity2, alignmentName);
                
                CleanUpCurveEntities();
            }
            catch (System.Exception ex)
            {
                Program.LogEx(ex);
            }
        }
        private void CleanUpCurveEntities()
        {
        }
        private void ButtonSelectPayItem_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // DialogResult is true only when the user confirms a pay item in the modal dialog.
                var f = new PayItemDatabaseWindow();
                f.ShowDialog();
                if (f.DialogResult == true)
                {
                    PavementMarking SelectedPM = new PavementMarking
                    (
                        f.SelectedPayItem2
                    );
                    // The chosen item is added to the separator history, and the settings are then
                    // saved and reloaded so the rebuilt dropdown reads the updated list.
                    mainuserform.AddPavementMarkingHistory(mainuserform.HistoryType.seperator, SelectedPM);
                    Program.settings.SaveSettings();
                    Program.settings.LoadSettings();
                    UpdateSeperationStripingDropdown(SelectedPM);
                }

            }
            catch (System.Exception ex)
            {
                Program.LogEx(ex);
            }
        }
        /// <summary>
        /// Rebuilds the dropdown the same way the constructor does, but selects index 1, the first
        /// history entry after the blank placeholder, whenever any entry exists.
        /// </summary>
        private void UpdateSeperationStripingDropdown(PavementMarking selectedPM)
        {
            ComboBoxSeperatorStripe.Items.Clear();
            PavementMarking EmptyPM = new PavementMarking();
            EmptyPM.PayitemDisplay = "";
            ComboBoxSeperatorStripe.Items.Add(EmptyPM);
            foreach (PavementMarking p in Program.settings.SeperatorPayItemHistory)
                ComboBoxSeperatorStripe.Items.Add(p);
            if (ComboBoxSeperatorStripe.Items.Count > 1)
                ComboBoxSeperatorStripe.SelectedIndex = 1;
        }
        /// <summary>
        /// Picking a new first entity resets startpoint and endpoint to that curve's own ends.
        /// </summary>
        private void ButtonSelectEntity1_Click(object sender, RoutedEventArgs e)
        {
            CleanUpCurveEntities();
            Curve cEntity = null;
            string EntityType = string.Empty;
            StripingUtilityDWG.PromptUserForEntity(ref cEntity, ref selAlignment1, ref EntityType);
            if (cEntity is null)
                return;
            startpoint = cEntity.StartPoint;
            endpoint = cEntity.EndPoint;
            curveEntity1 = cEntity;
            StripingUtilityDWG.UpdateFirstUserControlValues(EntityType);
            StripingUtilityDWG.FormatPointFieldContent(selAlignment1, curveEntity1);
        }
        private void ButtonSelectEntity2_Click(object sender, RoutedEventArgs e)
        {
            Curve cEntity = null;
            string EntityType = string.Empty;
            StripingUtilityDWG.PromptUserForEntity(ref cEntity, ref selAlignment2, ref EntityType);
            if (cEntity is null)
                return;
            curveEntity2 = cEntity;
            StripingUtilityDWG.UpdateSecondUserControlValues(EntityType);
        }
        /// <summary>
        /// Shared by the begin-point and end-point buttons. A case-insensitive name match selects
        /// the begin point, and any other sender sets the end point. Nothing happens until a first
        /// entity exists.
        /// </summary>
        private void ButtonSelectPoint_Click(object sender, RoutedEventArgs e)
        {
            var button = (Button)sender;
            if (button is null)
                return;
            if (curveEntity1 is null)
                return;
            // The point is read on the first curve, and its stored string is formatted against the
            // first alignment, if one was picked.
            var point = StripingUtilityDWG.ReadPointFromCurve(curveEntity1);
            var pointSting = StripingUtilityDWG.FormatPointString(point, selAlignment1);
            if (button.Name.ToLower().Equals(ButtonSelectBeginPointDWG.Name.ToLower()))
            {
                startpoint = point;
                Properties.Settings.Default.userSeparationStartPoint = pointSting;
            }
            else
            {
                endpoint = point;
                Properties.Settings.Default.userSeparationEndPoint = pointSting;
            }
        }
        private void UserControl_Loaded(object sender, RoutedEventArgs e)
        {
            CleanUpCurveEntities();
        }
        private void UserControl_Unloaded(object sender, RoutedEventArgs e)
        {
            CleanUpCurveEntities();
        }

        private void ButtonSelectAlignment_Click(object sender, RoutedEventArgs e)
        {

        }
        private void ButtonAssocAlignment_Click(object sender, RoutedEventArgs e)
        {

        }
        /// <summary>
        /// Selects the combo entry whose text exactly equals the alignment's name. If no entry
        /// matches, FindIndex returns -1 and the combo selection is cleared.
        /// </summary>
        private void OnAlignmentSelected(Alignment alignment)
        {
            if (alignment is null)
                return;
            var alignmentNames = new System.Collections.Generic.List<string>();
            foreach (var item in AlignmentCombo.Items)
            {
                alignmentNames.Add(item.ToString());
            }
            AlignmentCombo.SelectedIndex = alignmentNames.FindIndex(x => x.Equals(alignment.Name));
        }

        private void AlignmentCombo_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // Skips selection events raised before the control has finished initializing.
            if (!this.IsInitialized) return;
            if (AlignmentCombo.SelectedValue == null) return;
            // The choice is kept under userSeparationAlignmentName, while the constructor's
            // initial selection comes from userAlignmentName.
            Properties.Settings.Default.userSeparationAlignmentName = AlignmentCombo.SelectedValue.ToString();
        }
        private void AlignmentImage_MouseDown(object sender, MouseButtonEventArgs e)
        {
            Curve cEntity = null;
            string EntityType = string.Empty;
            Autodesk.Civil.DatabaseServices.Alignment selectedAlignment = null;
            // The alignment is returned by reference, and OnAlignmentSelected ignores a null
            // result when nothing is picked.
            StripingUtilityDWG.PromptUserForAlignment(ref cEntity, ref selectedAlignment, ref EntityType);
            OnAlignmentSelected(selectedAlignment);
        }

        private void ImageRefreshAlignment_MouseDown(object sender, MouseButtonEventArgs e)
        {
            // Reloads the alignment names, then restores the selection from the public Alignment
            // property when it is set.
            AlignmentUtility.SetAlignmentNames(AlignmentCombo);
            if (Alignment != null)
                AlignmentUtility.SetAlignmentComboboxSelection(AlignmentCombo, Alignment.Name);
        }
    }
}
