/*
 * Runs a WPF panel that draws diverge chevron markings between two curves picked in the drawing.
 * The constructor binds the panel to Program.settings and fills the alignment combo and the
 * chevron pay-item combo. ButtonDrawChevrons_Click resolves the pay item into Program.iStripe and
 * uses or prompts for the two curves held in curveEntity1 and curveEntity2. It then builds a
 * center line between them and hands both curves, the center line and the selected alignment name
 * to DivergeStripes.Draw. The entity and point buttons fill the same fields beforehand, so a later
 * draw can skip the prompts.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Input;
using System.Windows.Media;

using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Colors;
using Autodesk.Civil.DatabaseServices;

using Common;
using PavementMarkingTool.Drawing;


using static PavementMarkingTool.Drawing.DivergeStripes;
using static PavementMarkingTool.Drawing.CenterLineBetween2Plines;

namespace PavementMarkingTool
{
    /// <summary>
    /// Interaction logic for DivergeControl.xaml
    /// </summary>
    public partial class DivergeControl : UserControl
    {

        /// <summary>
        /// Set to the first curve's ends when it is picked, or by the begin/end point buttons; read
        /// only when curveEntity1 is rebuilt on a later draw.
        /// </summary>
        Point3d startpoint { get; set; }
        Point3d endpoint { get; set; }

        /// <summary>
        /// Draw prompts only for whichever of these curves is still null.
        /// </summary>
        Autodesk.AutoCAD.DatabaseServices.Curve curveEntity1 { get; set; }
        Autodesk.AutoCAD.DatabaseServices.Curve curveEntity2 { get; set; }

        /// <summary>
        /// Filled by the out parameter of PromptUserForEntity. A non-null selAlignment1 makes a
        /// redraw rebuild from the alignment's base curve, and it is passed to the center-line and
        /// point-format calls.
        /// </summary>
        Alignment selAlignment1 = null;
        Alignment selAlignment2 = null;

        /// <summary>
        /// Updated by AlignmentCombo_SelectionChanged and used by the refresh image to restore the
        /// combo selection.
        /// </summary>
        public Alignment Alignment { get; set; } = null;

        public DivergeControl()
        {
            InitializeComponent();
            // The XAML bindings read and write the shared settings object.
            this.DataContext = Program.settings;

            ExpanderControlPoints.Visibility = Visibility.Collapsed;

            ExpanderDivPointsDWG.Visibility = Visibility.Visible;


            AlignmentUtility.SetAlignmentNames(AlignmentCombo);
            // The initial selection comes from userAlignmentName, while later changes are stored
            // in userDivergeAlignmentName.
            AlignmentUtility.SetAlignmentComboboxSelection(AlignmentCombo, PavementMarkingTool.Properties.Settings.Default.userAlignmentName);

            try
            {
                Program.settings.SaveSettings();
                Program.settings.LoadSettings();

                ComboBoxChevronStripe.Items.Clear();

                // A blank entry goes first, so the added item always makes Count greater than zero
                // and index 0, the blank, is selected at start.
                var pm = new PavementMarking();
                pm.PayitemDisplay = "";
                ComboBoxChevronStripe.Items.Add(pm);

                // fill chevron pay items to the combobox
                foreach (var p in Program.settings.ChevronPayItemHistory)
                    ComboBoxChevronStripe.Items.Add(p);

                if (ComboBoxChevronStripe.Items.Count > 0)
                    ComboBoxChevronStripe.SelectedIndex = 0;
            }
            catch(Exception ex)
            {
                Program.LogEx(ex);
            }

            Loaded += Form_Loaded;

        }


        private void ButtonDrawChevrons_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                #region Validation

                if (ComboBoxChevronStripe.Items.Count == 0)
                {
                    Active.InfoMessage("Select pay item and try again.");
                    return;
                }

                // Rejects a blank or whitespace-only selection, such as the leading empty entry.
                if (ComboBoxChevronStripe.Text.Trim().Length == 0)
                {
                    Active.InfoMessage("Select pay item and try again.");
                    return;
                }

                #endregion


                // Looks up the pay item in the chevron history by the combo text and stores it in
                // the static Program.iStripe, which Draw receives.
                Program.iStripe = PavementMarking.GetPavementMarkingFromName(Program.settings.ChevronPayItemHistory, ComboBoxChevronStripe.Text);

                Curve polylineEntity;
                string payItemNumberString = string.Empty;

                // Ask user to select first entity
                if (curveEntity1 == null)
                {
                    // A null curve means nothing was picked, so the method stops without drawing.
                    StripingUtilityDWG.PromptUserForEntity(out polylineEntity, out selAlignment1, out payItemNumberString);
                    if (polylineEntity == null)
                    {
                        CleanUpCurveEntities();
                        return;
                    }

                    // The curve's ends become the default span for any later rebuild of this
                    // curve.
                    startpoint = polylineEntity.StartPoint;
                    endpoint = polylineEntity.EndPoint;
                    curveEntity1 = polylineEntity;

                    StripingUtilityDWG.UpdateFirstUserControlValues(payItemNumberString);
                    StripingUtilityDWG.FormatPointFieldContent(selAlignment1, curveEntity1);
                }
                else
                {
                    // On a repeat draw, the first curve is replaced by CreatePline between
                    // startpoint and endpoint. It follows the alignment's base curve when the pick
                    // returned an alignment, otherwise the stored curve, so points set with the
                    // begin/end buttons take effect here.
                    curveEntity1 = selAlignment1 != null ? StripingUtilityDWG.CreatePline(selAlignment1.BaseCurve, startpoint, endpoint) : StripingUtilityDWG.CreatePline(curveEntity1, startpoint, endpoint);
                }


                // Ask user to select second stripe
                if (curveEntity2 == null)
                {
                    // The second curve is prompted for only when unset and is never rebuilt from
                    // stored points.
                    StripingUtilityDWG.PromptUserForEntity(out polylineEntity, out selAlignment2, out payItemNumberString);
                    if (polylineEntity == null)
                    {
                        CleanUpCurveEntities();
                        return;
                    }

                    curveEntity2 = polylineEntity;
                    StripingUtilityDWG.UpdateSecondUserControlValues(payItemNumberString);
                }

                

                // Also catches a null returned by CreatePline in the rebuild branch.
                if (curveEntity1 == null || curveEntity2 == null)
                {
                    CleanUpCurveEntities();
                    return;
                }

                // The center path depends on both curves plus selAlignment1; a null result is
                // logged and the draw is abandoned.
                var avgArcCenterLine = CenterLineBetween2Plines.GetCenterLineCurve(curveEntity1, curveEntity2, selAlignment1);
                if (avgArcCenterLine == null)
                {
                    Program.Log("Diverge: Unable to define center path between curves.");
                    CleanUpCurveEntities();
                    return;
                }

                // The user is told to select an alignment when none is selected.
                if (AlignmentCombo.SelectedItem is null)
                {
                    // This check runs after the curves are picked, and they stay in the fields, so
                    // the next click after choosing an alignment does not prompt for them again.
                    Active.InfoMessage("Select alignment and try again.");
                    CleanUpCurveEntities();
                    return;
                }
                // Draw receives the alignment by its display name, not as an object.
                string selectedAlignmentStr = AlignmentCombo.SelectedItem.ToString();

                DivergeStripes.Draw(Program.iStripe, avgArcCenterLine, curveEntity1, curveEntity2, selectedAlignmentStr);

                CleanUpCurveEntities();

            }
            catch (Exception ex)
            {
                // Errors are logged and swallowed, so a failed draw leaves the panel usable.
                Program.LogEx(ex);
            }
        }


        void Form_Loaded(object sender, RoutedEventArgs e)
        {
        }

        void CleanUpCurveEntities()
        {
        }

        




        /// <summary>
        /// Opens the pay-item database window modally; only an OK result adds the chosen item to
        /// the chevron history, persists it and refills the combo.
        /// </summary>
        private void ButtonSelectPayItem_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                var dlg = new PayItemDatabaseWindow();
                dlg.ShowDialog();
                if (dlg.DialogResult == true)
                {
                    PavementMarking pm = new PavementMarking(dlg.SelectedPayItem2);
                    mainuserform.AddPavementMarkingHistory(mainuserform.HistoryType.chevron, pm);
                    Program.settings.SaveSettings();
                    Program.settings.LoadSettings();

                    UpdateChevronStripingDropdown(pm);
                }
            }
            catch (Exception ex)
            {
                Program.LogEx(ex);
            }
        }

        /// <summary>
        /// Rebuilds the combo as a blank entry followed by the history. When the history has
        /// entries, index 1, the first history item, is selected: a history of 3 gives 4 items with
        /// index 1 chosen. With an empty history nothing is selected.
        /// </summary>
        private void UpdateChevronStripingDropdown(PavementMarking selectedPM)
        {
            ComboBoxChevronStripe.Items.Clear();

            var pm = new PavementMarking();
            pm.PayitemDisplay = "";
            ComboBoxChevronStripe.Items.Add(pm);

            // fill chevron pay items to the combobox
            foreach (var p in Program.settings.ChevronPayItemHistory)
                ComboBoxChevronStripe.Items.Add(p);

            if (ComboBoxChevronStripe.Items.Count > 1)
                ComboBoxChevronStripe.SelectedIndex = 1;
        }

        /// <summary>
        /// Replaces the first curve and resets the start and end points to its ends; a cancelled
        /// pick leaves the previous curve in place.
        /// </summary>
        private void ButtonSelectEntity1_Click(object sender, RoutedEventArgs e)
        {
            CleanUpCurveEntities();

            Autodesk.AutoCAD.DatabaseServices.Curve polylineEntity = null;
            string payItemNumberStr = string.Empty;
            StripingUtilityDWG.PromptUserForEntity(out polylineEntity, out selAlignment1, out payItemNumberStr);
            if (polylineEntity == null)
                return;

            startpoint = polylineEntity.StartPoint;
            endpoint = polylineEntity.EndPoint;
            curveEntity1 = polylineEntity;

            StripingUtilityDWG.UpdateFirstUserControlValues(payItemNumberStr);
            StripingUtilityDWG.FormatPointFieldContent(selAlignment1, curveEntity1);

        }

        /// <summary>
        /// Unlike the first-curve button, the result is assigned even when null, which clears
        /// curveEntity2 so the next draw prompts for it again.
        /// </summary>
        private void ButtonSelectEntity2_Click(object sender, RoutedEventArgs e)
        {
            Autodesk.AutoCAD.DatabaseServices.Curve polylineEntity;
            string payItemNumberStr = string.Empty;
            StripingUtilityDWG.PromptUserForEntity(out polylineEntity, out selAlignment2, out payItemNumberStr);
            curveEntity2 = polylineEntity;
            StripingUtilityDWG.UpdateSecondUserControlValues(payItemNumberStr);
        }

        /// <summary>
        /// Shared by the begin and end point buttons. The sender's name is compared
        /// case-insensitively with ButtonSelectBeginPointDWG, and any other button is treated as
        /// the end point.
        /// </summary>
        private void ButtonSelectPoint_Click(object sender, RoutedEventArgs e)
        {
            Button button = (Button)sender;
            if (button == null) return;

            // The point is read on the first curve, so nothing happens until one is picked.
            if (curveEntity1 == null) return;

            var point = StripingUtilityDWG.ReadPointFromCurve(curveEntity1);
            // The point is formatted against selAlignment1 and kept in the diverge start or end
            // setting for display.
            string starting_chainage_raw = StripingUtilityDWG.FormatPointString(point, selAlignment1);

            if (button.Name.ToLower().Equals(ButtonSelectBeginPointDWG.Name.ToLower()))
            {
                startpoint = point;
                PavementMarkingTool.Properties.Settings.Default.userDivergeStartPoint = starting_chainage_raw;
            }
            else 
            {
                endpoint = point;
                PavementMarkingTool.Properties.Settings.Default.userDivergeEndPoint = starting_chainage_raw;
            }
        }


        /// <summary>
        /// Both load and unload run the same curve cleanup.
        /// </summary>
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
        /// Matches the alignment name against each combo item's ToString. When the name is missing,
        /// FindIndex returns -1, which clears the selection; the selection handler then ignores the
        /// resulting null value.
        /// </summary>
        void OnAlignmentSelected(Autodesk.Civil.DatabaseServices.Alignment alignment)
        {
            if (alignment == null)
                return;

            var items = new List<string>();
            foreach (var item in AlignmentCombo.Items)
                items.Add(item.ToString());

            int iSelected = items.FindIndex(x => x.Equals(alignment.Name));
            AlignmentCombo.SelectedIndex = iSelected;
        }

        /// <summary>
        /// Skips events raised before initialization completes, such as those fired while
        /// InitializeComponent fills the combo.
        /// </summary>
        private void AlignmentCombo_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (this.IsInitialized == false)
                return;

            if (AlignmentCombo.SelectedValue == null)
                return;

            // The name is saved immediately, so the choice persists even if the alignment lookup
            // below fails.
            PavementMarkingTool.Properties.Settings.Default.userDivergeAlignmentName = AlignmentCombo.SelectedValue.ToString();
            PavementMarkingTool.Properties.Settings.Default.Save();

            string alignmentName = AlignmentCombo.SelectedValue.ToString();
            if (string.IsNullOrEmpty(alignmentName))
                return;


            Autodesk.Civil.DatabaseServices.Alignment alignment = this.Alignment;
            // Alignment changes only when SetCurrentAlignmentFromName reports success; otherwise
            // the previous object is kept.
            if (AlignmentUtility.SetCurrentAlignmentFromName(alignmentName, ref alignment))
                this.Alignment = alignment;     // set the Alignment property
        }

       
        /// <summary>
        /// Lets the user pick an alignment in the drawing. Selecting it in the combo then updates
        /// the Alignment property through the selection handler.
        /// </summary>
        private void AlignmentImage_MouseDown(object sender, MouseButtonEventArgs e)
        {
            Autodesk.AutoCAD.DatabaseServices.Curve polylineEntity;
            string payItemNumberStr = string.Empty;
            Alignment alignment = null;
            StripingUtilityDWG.PromptUserForAlignment(out polylineEntity, out alignment, out payItemNumberStr);

             OnAlignmentSelected(alignment);
        }

        /// <summary>
        /// Reloads the alignment names, for example after alignments change in the drawing, and
        /// restores the current selection when an alignment is known.
        /// </summary>
        private void ImageRefreshAlignment_MouseDown(object sender, MouseButtonEventArgs e)
        {
            AlignmentUtility.SetAlignmentNames(AlignmentCombo);
            if (Alignment != null)
                AlignmentUtility.SetAlignmentComboboxSelection(AlignmentCombo, Alignment.Name);
        }
    }
}
