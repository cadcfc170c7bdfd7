/*
 * WPF code-behind for a separation-stripe panel. The user picks two curves, each possibly tied to
 * a Civil 3D alignment, and can set a begin and end point on the first curve. They also choose a
 * separator pay item and an alignment, and the draw button computes a centerline between the
 * curves and passes everything to SeparationStripes.DrawByEntity. The selection handlers and the
 * draw handler share state through the curve, point and alignment fields, and the draw handler
 * prompts for any curve not yet stored. The angle and point handlers write their results into
 * Properties.Settings.Default.
 */
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.Civil.DatabaseServices;
using PavementMarkingToolsCore;
using Common;
using PavementMarkingToolsCore.Drawing;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Input;

namespace PavementMarkingToolsCore
{
    /// <summary>
    /// Interaction logic for SeperationControl.xaml
    /// </summary>
    public partial class SeparationControl
    {
        #region Local Variables

        /// <summary>
        /// Used only when the alignment list is refreshed, to reselect this alignment's name; when
        /// it is null the refreshed combo keeps whatever selection SetAlignmentNames leaves.
        /// </summary>
        public Alignment Alignment { get; set; } = null;
        /// <summary>
        /// Set to the first curve's own start and end when that curve is picked, and overwritten by
        /// ButtonSelectPoint_Click; on later draws both are passed to CreatePline to rebuild the
        /// first curve.
        /// </summary>
        private Point3d startpoint { get; set; }
        private Point3d endpoint { get; set; }
        /// <summary>
        /// Once set, each draw replaces it with the CreatePline result, so a second draw without an
        /// alignment rebuilds from the previous draw's polyline.
        /// </summary>
        private Curve curveEntity1 { get; set; }
        private Curve curveEntity2 { get; set; }
        private List<PavementMarking> payItemsList = new List<PavementMarking>();
        /// <summary>
        /// Filled through the ref argument of PromptUserForEntity. When it is non-null, its
        /// BaseCurve is the source for rebuilding the first curve, and it is also handed to the
        /// centerline computation.
        /// </summary>
        private Alignment selAlignment1 = null;
        private Alignment selAlignment2 = null;

        #endregion

        #region Constructors

        public SeparationControl()
        {
            InitializeComponent();
            // Bindings in the XAML read and write the shared Program.settings object.
            DataContext = Program.settings;

            this.ExpanderSepPointsDWG.Visibility = Visibility.Visible;
            this.ExpanderControlPoints.Visibility = Visibility.Collapsed;

            // The initial combo selection comes from userAlignmentName, while the selection
            // handler later writes userSeparationAlignmentName.
            string selectedAlignmentName = Properties.Settings.Default.userAlignmentName;

            AlignmentUtility.SetAlignmentNames(AlignmentCombo);
            AlignmentUtility.SetAlignmentComboboxSelection(AlignmentCombo, selectedAlignmentName);

            try
            {
                // The current settings are saved and then reloaded before SeperatorPayItemHistory
                // is read to fill the dropdown.
                Program.settings.SaveSettings();
                Program.settings.LoadSettings();

                this.ComboBoxSeperatorStripe.Items.Clear();

                // A blank placeholder always sits at index 0, so the history entries start at
                // index 1.
                var pavementMarking = new PavementMarking
                {
                    PayitemDisplay = ""
                };
                this.ComboBoxSeperatorStripe.Items.Add(pavementMarking);

                foreach (PavementMarking pm in Program.settings.SeperatorPayItemHistory)
                    this.ComboBoxSeperatorStripe.Items.Add(pm);

                // The blank entry was just added, so the count is at least one and the placeholder
                // is what gets selected.
                if (this.ComboBoxSeperatorStripe.Items.Count > 0)
                    this.ComboBoxSeperatorStripe.SelectedIndex = 0;
            }
            catch (System.Exception ex)
            {
                LogUtility.LogEx(ex);
            }

            Loaded += Form_Loaded;
        }

        private void Form_Loaded(object sender, RoutedEventArgs e)
        {

        }

        #endregion

        #region Events

        private void ButtonAngleByTwoPoints_Click(object sender, EventArgs e)
        {
            Transaction transaction;

            try
            {
                // The transaction is created before the document lock, and the using block below
                // disposes it whether or not Commit is reached.
                transaction = Active.Database.TransactionManager.StartTransaction();

                //lock command window
                using (Active.Document.LockDocument())
                {
                    using (transaction)
                    {
                        //get start and end point
                        Point3d startPoint = StripingUtilityDWG.GetPoint(transaction, "Select first point");
                        Point3d endPoint = StripingUtilityDWG.GetPoint(transaction, "Select second point");

                        //calculate angle
                        int iAngle = (int)(Math.Atan2(endPoint.Y - startPoint.Y, endPoint.X - startPoint.X) * 180 / Math.PI);
                        if (iAngle < 0)
                            iAngle = (360 + iAngle);

                        //set user value
                        Properties.Settings.Default.userSeparationAngle = iAngle;

                        //set textbox value
                        this.TextBoxStripeAngle.Text = iAngle.ToString();

                        // Committed only after both points are read; an exception in either prompt
                        // skips the commit and is logged.
                        transaction.Commit();
                    }
                }
            }
            catch (System.Exception ex)
            {
                LogUtility.LogEx(ex);
            }
        }

        private void ButtonDrawStripes_Click(object sender, EventArgs e)
        {
            try
            {
                if ((this.ComboBoxSeperatorStripe.Items.Count == 0))
                {
                    Active.InfoMessage("Select pay item and try again.");
                    return;
                }

                // The text is blank while the placeholder entry is selected, which stops drawing
                // until a real pay item is chosen.
                if (this.ComboBoxSeperatorStripe.Text.Trim().Length == 0)
                {
                    Active.InfoMessage("Select pay item and try again.");
                    return;
                }

                // The stripe definition is looked up by the combo's display text in the separator
                // history and stored in the shared Program.iStripe.
                Program.iStripe = PavementMarking.GetPavementMarkingFromName(Program.settings.SeperatorPayItemHistory, this.ComboBoxSeperatorStripe.Text);
                Autodesk.AutoCAD.DatabaseServices.Curve entity = null;

                string s = string.Empty;

                //check if stored values are null
                if (curveEntity1 == null)
                {
                    // The first curve is only prompted for when none is stored. As in
                    // ButtonSelectEntity1_Click, the trim range is reset to the whole curve.
                    StripingUtilityDWG.PromptUserForEntity(ref entity, ref selAlignment1, ref s);

                    if (entity == null)
                    {
                        return;
                    }

                    startpoint = entity.StartPoint;
                    endpoint = entity.EndPoint;

                    //store stripe centerline here
                    curveEntity1 = entity;

                    //update the UI with the new entity values
                    StripingUtilityDWG.UpdateFirstUserControlValues(s);
                    StripingUtilityDWG.FormatPointFieldContent(selAlignment1, curveEntity1);
                }
                else
                {
                    // A stored first curve is rebuilt between startpoint and endpoint. The
                    // alignment's base curve is preferred as the source, and the stored curve
                    // itself is used otherwise.
                    if (selAlignment1 != null)
                        curveEntity1 = StripingUtilityDWG.CreatePline(selAlignment1.BaseCurve, startpoint, endpoint);
                    else
                        curveEntity1 = StripingUtilityDWG.CreatePline(curveEntity1, startpoint, endpoint);
                }

                // The second curve is taken as picked, with no begin or end point applied to it.
                if (curveEntity2 == null)
                {
                    //Get stripe offset here
                    StripingUtilityDWG.PromptUserForEntity(ref entity, ref selAlignment2, ref s);

                    if (entity == null)
                    {
                        return;
                    }

                    //store stripe offset here
                    curveEntity2 = entity;

                    StripingUtilityDWG.UpdateSecondUserControlValues(s);
                }

                if (curveEntity1 == null || curveEntity2 == null)
                {
                    return;
                }

                // selAlignment1 may be null here, when the first curve was not tied to an
                // alignment.
                Polyline PlineCenter =  CenterLineBetween2Plines.GetCenterLineCurve(curveEntity1, curveEntity2, selAlignment1);

                // Only logged, with no message shown to the user.
                if (PlineCenter == null)
                {
                    LogUtility.Log("Separation: Unable to define center path between curves.");
                    return;
                }

                // SelectedItem is null when the alignment combo has no selection. In that case the
                // user is told to pick one and nothing is drawn.
                if (AlignmentCombo.SelectedItem == null)
                {
                    Active.InfoMessage("Select alignment and try again.");
                    return;
                }
                // The alignment is passed to the drawing code by its combo text, not as an object.
                var alignmentName = AlignmentCombo.SelectedItem.ToString();

                //draw
                SeparationStripes.DrawByEntity(
                    Program.iStripe,
                    PlineCenter,
                    curveEntity1,
                    curveEntity2,
                    alignmentName);

                if (payItemsList != null) {
                    payItemsList.Clear();
                }
            }
            catch (System.Exception ex)
            {
                LogUtility.LogEx(ex);
            }
        }

        private void ButtonSelectPayItem_Click(object sender, EventArgs e)
        {
            PayItemDatabaseWindow form;
            PavementMarking pm;

            try
            {
                form = new PayItemDatabaseWindow();
                form.ShowDialog();
                if (form.DialogResult.GetValueOrDefault())
                {
                    // A new PavementMarking is built from the dialog's selection, added to the
                    // separator history, and persisted. The dropdown is then rebuilt from that
                    // history.
                    pm = new PavementMarking(form.SelectedPayItem2);
                    mainuserform.AddPavementMarkingHistory(mainuserform.HistoryType.seperator, pm);

                    Program.settings.SaveSettings();
                    Program.settings.LoadSettings();

                    this.UpdateSeperationStripingDropdown(pm);
                }
            }
            catch (System.Exception ex)
            {
                LogUtility.LogEx(ex);
            }
        }

        /// <summary>
        /// Clears and updates pay item dropdown menu
        /// </summary>
        /// <param name="selectedPM"></param>
        private void UpdateSeperationStripingDropdown(PavementMarking selectedPM)
        {
            this.ComboBoxSeperatorStripe.Items.Clear();

            var pavementMarking = new PavementMarking
            {
                PayitemDisplay = ""
            };
            this.ComboBoxSeperatorStripe.Items.Add(pavementMarking);

            foreach (PavementMarking pm in Program.settings.SeperatorPayItemHistory)
                this.ComboBoxSeperatorStripe.Items.Add(pm);

            // Index 1 is the first history entry after the blank placeholder. If the history is
            // empty, only the placeholder remains and no entry is selected after the Clear.
            if (this.ComboBoxSeperatorStripe.Items.Count > 1)
                this.ComboBoxSeperatorStripe.SelectedIndex = 1;
        }

        /// <summary>
        /// User selects first entity on screen
        /// </summary>
        private void ButtonSelectEntity1_Click(object sender, EventArgs e)
        {
            Autodesk.AutoCAD.DatabaseServices.Curve entity = null; 
            string s = string.Empty;

            // All three ref arguments are outputs: the picked curve, its alignment if any, and a
            // description string for the panel.
            StripingUtilityDWG.PromptUserForEntity(ref entity, ref selAlignment1, ref s);

            if (entity == null)
                return;

            // A new pick resets the begin and end points to the whole curve.
            startpoint = entity.StartPoint;
            endpoint = entity.EndPoint;

            curveEntity1 = entity;

            //update the UI with the new entity values
            StripingUtilityDWG.UpdateFirstUserControlValues(s);
            StripingUtilityDWG.FormatPointFieldContent(selAlignment1, curveEntity1);
        }

        /// <summary>
        /// User selects second entity on screen
        /// </summary>
        private void ButtonSelectEntity2_Click(object sender, EventArgs e)
        {
            Autodesk.AutoCAD.DatabaseServices.Curve entity = null;
            string s = string.Empty;

            // Unlike the first curve, no begin or end point range is recorded here.
            StripingUtilityDWG.PromptUserForEntity(ref entity, ref selAlignment2, ref s);
            if (entity == null)
                return;
            
            curveEntity2 = entity;

            StripingUtilityDWG.UpdateSecondUserControlValues(s);
        }

        /// <summary>
        /// User selects the beginning or end point of the first entity
        /// </summary>
        private void ButtonSelectPoint_Click(object sender, EventArgs e)
        {
            System.Windows.Controls.Button btn = (System.Windows.Controls.Button)sender;
            if (btn == null)
                return;

            // A point can only be read once a first curve exists.
            if (curveEntity1 == null)
                return;

            // The point is read against the first curve and formatted relative to the first
            // alignment. A case-insensitive name match with the begin button sets the start, and
            // any other sender sets the end.
            Point3d R = StripingUtilityDWG.ReadPointFromCurve(curveEntity1);
            var formattedPoint = StripingUtilityDWG.FormatPointString(R, selAlignment1);
            if (btn.Name.ToLower().Equals(ButtonSelectBeginPointDWG.Name.ToLower()))
            {
                startpoint = R;
                Properties.Settings.Default.userSeparationStartPoint = formattedPoint;
            }
            else
            {
                endpoint = R;
                Properties.Settings.Default.userSeparationEndPoint = formattedPoint;
            }
        }

        private void UserControl_Loaded(object sender, RoutedEventArgs e)
        {

        }

        private void UserControl_Unloaded(object sender, RoutedEventArgs e)
        {

        }

        private void OnAlignmentSelected(Alignment alignment)
        {
            if (alignment == null)
                return;

            //list of alignment names in combobox
            List<string> alignmentNames = new List<string>();
            foreach (var a in AlignmentCombo.Items)
                alignmentNames.Add(a.ToString());
            
            // FindIndex returns -1 when the name is not in the list, which clears the combo
            // selection.
            AlignmentCombo.SelectedIndex = alignmentNames.FindIndex(x => x.Equals(alignment.Name));
        }

        private void AlignmentCombo_SelectionChanged(object sender, System.Windows.Controls.SelectionChangedEventArgs e)
        {
            // SelectionChanged can fire while InitializeComponent is still loading items; those
            // early events are ignored.
            if (IsInitialized == false)
                return;

            if (AlignmentCombo.SelectedValue == null)
                return;

            // Every non-null selection is stored, and the empty-string check that follows changes
            // nothing.
            Properties.Settings.Default.userSeparationAlignmentName = AlignmentCombo.SelectedValue.ToString();

            if (string.IsNullOrEmpty(AlignmentCombo.SelectedValue.ToString()))
            {
                return;
            }
        }

        /// <summary>
        /// Prompt user to select an alignment from the drawing
        /// </summary>
        private void AlignmentImage_MouseDown(object sender, MouseButtonEventArgs e)
        {
            Autodesk.AutoCAD.DatabaseServices.Curve entity = null;
            string s = string.Empty;
            Alignment selectedAlignment = null;
            bool alignmentWarning = false;

            // Only the picked alignment is used afterwards; the curve, description and warning
            // flag are discarded.
            StripingUtilityDWG.PromptUserForAlignment(ref entity, ref selectedAlignment, ref s, ref alignmentWarning);

            this.OnAlignmentSelected(selectedAlignment);
        }

        /// <summary>
        /// Refresh the combobox of alignments
        /// </summary>
        private void ImageRefreshAlignment_MouseDown(object sender, MouseButtonEventArgs e)
        {
            // The names are reloaded first, so the reselection by the Alignment property's name
            // runs against the fresh list.
            AlignmentUtility.SetAlignmentNames(AlignmentCombo);
            if (Alignment != null)
                AlignmentUtility.SetAlignmentComboboxSelection(AlignmentCombo, Alignment.Name);
        }

        #endregion
    }
}
