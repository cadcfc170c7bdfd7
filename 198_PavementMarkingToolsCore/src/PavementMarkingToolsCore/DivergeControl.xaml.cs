/*
 * A WPF panel that draws chevron stripes across a diverge area between two curves picked in the
 * drawing. The constructor binds the panel to the shared program settings and fills the alignment
 * and chevron pay-item combos. The entity buttons store the first curve with its start and end
 * points, and the second curve, in fields. The point buttons then narrow the first curve's stored
 * range. The draw button prompts for any curve not yet picked and rebuilds curve 1 between the
 * stored points. It then finds a centre line between the two curves and hands everything to
 * DivergeStripes.Draw with the selected alignment name.
 */
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Aec.PropertyData.DatabaseServices;
using Autodesk.Civil.DatabaseServices;
using System.Windows;
using System.Windows.Controls;
using System.Collections.Generic;
using System;
using System.Windows.Input;
using PavementMarkingToolsCore.Properties;
using PavementMarkingToolsCore.Drawing;
using Common;
using Autodesk.AutoCAD.Runtime;
using CheckBox = System.Windows.Controls.CheckBox;
using PavementMarkingToolsCore;

namespace PavementMarkingToolsCore {
public partial class DivergeControl : UserControl
{
    /// <summary>
    /// Only the drawing-point expander is shown at start; the control-point expander stays
    /// collapsed.
    /// </summary>
    public DivergeControl()
    {
        this.InitializeComponent();

        this.DataContext = Program.settings;
        this.ExpanderControlPoints.Visibility = Visibility.Collapsed;

        this.ExpanderDivPointsDWG.Visibility = Visibility.Visible;

        // The saved name is read before the combo is refilled, so the earlier selection can be
        // restored by name afterwards.
        string prevAlignmentName = Settings.Default.userAlignmentName;
        AlignmentUtility.SetAlignmentNames(this.AlignmentCombo);
        AlignmentUtility.SetAlignmentComboboxSelection(this.AlignmentCombo, prevAlignmentName);
        try
        {
            // Reload settings  
            Program.settings.SaveSettings();
            Program.settings.LoadSettings();
            
            // A blank marking with empty display text goes first, then each chevron history item;
            // with three history items the combo holds four entries.
            this.ComboBoxChevronStripe.Items.Clear();
            PavementMarking blankPavementMarking = new PavementMarking();
            blankPavementMarking.PayitemDisplay = "";
            this.ComboBoxChevronStripe.Items.Add(blankPavementMarking);

            foreach (PavementMarking item in Program.settings.ChevronPayItemHistory)
            {
                this.ComboBoxChevronStripe.Items.Add(item);
            }

            // The blank entry makes the count at least 1, so the blank is what starts selected and
            // the user must pick a real pay item before drawing.
            if (this.ComboBoxChevronStripe.Items.Count > 0)
                this.ComboBoxChevronStripe.SelectedIndex = 0;
        }
        catch (System.Exception ex )
        {
            // A failure while reloading or filling is only logged, and construction continues with
            // whatever items were already added.
            LogUtility.LogEx(ex);
        }
        this.Loaded += Form_Loaded;
    }

    /// <summary>
    /// Range on curve 1 to stripe: set to the curve's ends when it is picked, or replaced one at a
    /// time by ButtonSelectPoint_Click.
    /// </summary>
    Point3d startpoint { get; set; }
    Point3d endpoint { get; set; }
    Curve curveEntity1 { get; set; }
    Curve curveEntity2 { get; set; }
    /// <summary>
    /// Filled through ref by the entity prompt; when set, curve 1 is rebuilt from this alignment's
    /// base curve rather than from the stored curve.
    /// </summary>
    Alignment selAlignment1 = null;
    Alignment selAlignment2 = null;
    public Alignment Alignment { get; set; } = null;
    /// <summary>
    /// Emptied after each successful draw.
    /// </summary>
    List<PavementMarking> payItemsList = new List<PavementMarking>();

    /// <summary>
    /// Validates the pay item, makes sure both curves exist, rebuilds curve 1 between startpoint
    /// and endpoint, and draws stripes along the centre line between the curves. Any stop before
    /// drawing leaves the stored picks in place for the next click.
    /// </summary>
    private void ButtonDrawChevrons_Click(object sender, RoutedEventArgs e)
    {
        try
        {
        
            if (this.ComboBoxChevronStripe.Items.Count == 0)
            {
                Active.InfoMessage("Select pay item and try again.");
                return;
            }
            // With the blank first entry selected, Text is empty, so this message appears until a
            // history item is chosen.
            if (this.ComboBoxChevronStripe.Text.Trim().Length == 0)
            {
                Active.InfoMessage("Select pay item and try again.");
                return;
            }
       
            // Validate payItem
            Program.iStripe = PavementMarking.GetPavementMarkingFromName(Program.settings.ChevronPayItemHistory, 
                this.ComboBoxChevronStripe.Text);

            // Prompt for entity points if not already set
            Curve curve = null;
            string description = string.Empty;
            // If element 1 was never picked, the user is prompted here. The stored start and end
            // points are then set to the picked curve's ends, so it is used whole.
            if (curveEntity1 == null)
            {
                StripingUtilityDWG.PromptUserForEntity(ref curve, ref selAlignment1, ref description);
                    
                // No curve came back from the prompt, so nothing is stored and no drawing happens.
                if (curve == null)
                {
                    return;
                }
                startpoint = curve.StartPoint;
                endpoint = curve.EndPoint;
                curveEntity1 = curve;

                StripingUtilityDWG.UpdateFirstUserControlValues(description);
                StripingUtilityDWG.FormatPointFieldContent(selAlignment1, curveEntity1);
            }
            else
            {
                //Recreate curve if it was changed elsewhere.
                if (selAlignment1 != null)
                    curveEntity1 = StripingUtilityDWG.CreatePline(selAlignment1.BaseCurve, startpoint, endpoint);
                else
                    curveEntity1 = StripingUtilityDWG.CreatePline(curveEntity1, startpoint, endpoint);
            }


            if (curveEntity2 == null)
            {
                StripingUtilityDWG.PromptUserForEntity(ref curve, ref selAlignment2, ref description);
                    
                if (curve == null)
                {
                    return;
                }
                curveEntity2 = curve;
                StripingUtilityDWG.UpdateSecondUserControlValues(description);
            }

            if (curveEntity1 == null || curveEntity2 == null)
            {
                return;
            }

            // Curve 1 may now be a rebuilt polyline limited to startpoint–endpoint; selAlignment1
            // may be null if a plain curve was picked.
            Polyline centerLine = CenterLineBetween2Plines.GetCenterLineCurve(curveEntity1, curveEntity2, selAlignment1);
            // This failure is only logged, so the user sees no message.
            if (centerLine == null)
            {
                Common.LogUtility.Log("Diverge: Unable to define center path between curves.");
                return;
            }

            // SelectedItem is null when no alignment is selected. In that case the user is told
            // to pick one and nothing is drawn.
            if (AlignmentCombo.SelectedItem == null)
            {
                Active.InfoMessage("Select alignment and try again.");
                return;
            }
            // The alignment's ToString text is the name passed to the drawing code.
            string alignmentName = AlignmentCombo.SelectedItem.ToString();
            DivergeStripes.Draw(Program.iStripe, centerLine, curveEntity1, curveEntity2, alignmentName);


                if (payItemsList != null)
                {
                    payItemsList.Clear(); // Clear any selected pay items.
                }
            }
        catch (System.Exception ex)
        {
            // Errors from prompting, geometry or drawing are logged, and the picked entities stay
            // stored.
            LogUtility.LogEx(ex);
        }
    }

    private void Form_Loaded(object sender, RoutedEventArgs e)
    {
    }

    /// <summary>
    /// Opens the pay-item database dialog modally. On OK, it records the chosen item in chevron
    /// history, reloads settings and refills the dropdown.
    /// </summary>
    private void ButtonSelectPayItem_Click(object sender, RoutedEventArgs e)
    {
        try
        {
            PayItemDatabaseWindow window = new PayItemDatabaseWindow();
            window.ShowDialog();
            if (window.DialogResult == true)
            {
                PavementMarking pavementInfo = new PavementMarking(window.SelectedPayItem2);

                // Update history for striping
                mainuserform.AddPavementMarkingHistory(mainuserform.HistoryType.chevron, pavementInfo);

                // Reload settings
                Program.settings.SaveSettings();
                Program.settings.LoadSettings();
                UpdateChevronStripingDropdown(pavementInfo);
            }
        }
        catch (System.Exception ex)
        {
            LogUtility.LogEx(ex);
        }
    }
    /// <summary>
    /// Refills the combo the same way as the constructor, but selects index 1 (the first history
    /// entry after the blank) whenever any history exists.
    /// </summary>
    private void UpdateChevronStripingDropdown(PavementMarking selectedPM)
    {
        
        this.ComboBoxChevronStripe.Items.Clear();
        PavementMarking blankPavementMarking = new PavementMarking();
        blankPavementMarking.PayitemDisplay = "";
        this.ComboBoxChevronStripe.Items.Add(blankPavementMarking);

        foreach (PavementMarking item in Program.settings.ChevronPayItemHistory)
        {
            this.ComboBoxChevronStripe.Items.Add(item);
        }

        if (this.ComboBoxChevronStripe.Items.Count > 1)
            this.ComboBoxChevronStripe.SelectedIndex = 1;
    }

    /// <summary>
    /// Picking a new first curve resets startpoint and endpoint to its full ends, so earlier point
    /// picks are discarded.
    /// </summary>
    private void ButtonSelectEntity1_Click(object sender, RoutedEventArgs e)
    {
        Curve curve = null;
        string description = string.Empty;

        StripingUtilityDWG.PromptUserForEntity(ref curve, ref selAlignment1, ref description);
        if (curve == null)
            return;
        startpoint = curve.StartPoint;
        endpoint = curve.EndPoint;
        curveEntity1 = curve;

        StripingUtilityDWG.UpdateFirstUserControlValues(description);
        StripingUtilityDWG.FormatPointFieldContent(selAlignment1, curveEntity1);
    }

    /// <summary>
    /// Whatever comes back is stored even when no curve is returned, so a null here makes the next
    /// draw prompt for curve 2 again.
    /// </summary>
    private void ButtonSelectEntity2_Click(object sender, RoutedEventArgs e)
    {
        Curve curve = null;
        string description = string.Empty;
        StripingUtilityDWG.PromptUserForEntity(ref curve, ref selAlignment2, ref description);
        curveEntity2 = curve;
        StripingUtilityDWG.UpdateSecondUserControlValues(description);
    }

    /// <summary>
    /// Handles both the begin and end point buttons. It reads a point on curve 1 and stores it as
    /// the new start or end. The formatted text is saved to settings. Names are compared
    /// case-insensitively; any button other than the begin button sets the end point.
    /// </summary>
    private void ButtonSelectPoint_Click(object sender, RoutedEventArgs e)
    {
        Button btn = sender as Button;
        if (btn == null)
            return;
        // Points are read from curve 1, so it must be picked first.
        if (curveEntity1 == null)
            return;

        Point3d pp = StripingUtilityDWG.ReadPointFromCurve(curveEntity1);
        string pointString = StripingUtilityDWG.FormatPointString(pp, selAlignment1);

        if (btn.Name.ToLower().Equals(this.ButtonSelectBeginPointDWG.Name.ToLower()))
        {
            this.startpoint = pp;
            Settings.Default.userDivergeStartPoint = pointString;
        }
        else
        {
            this.endpoint = pp;
            Settings.Default.userDivergeEndPoint = pointString;
        }
    }
        
    /// <summary>
    /// Matches the alignment to a combo entry by its text. If no entry matches, FindIndex returns
    /// -1, which clears the combo selection.
    /// </summary>
    private void OnAlignmentSelected(Alignment alignment)
    {
        if (alignment == null)
            return;

        // Convert to string
        List<string> list = new List<string>();
        foreach (object item in this.AlignmentCombo.Items)
        {
            list.Add(item.ToString());
        }

        this.AlignmentCombo.SelectedIndex = list.FindIndex(x => x.Equals(alignment.Name));
    }

    /// <summary>
    /// Saves the chosen alignment name to settings and makes that alignment current in the drawing.
    /// </summary>
    private void AlignmentCombo_SelectionChanged(object sender, SelectionChangedEventArgs e)
    {
        // Selection events raised while the XAML is still loading are ignored.
        if (!this.IsInitialized)
            return;
        if (this.AlignmentCombo.SelectedValue == null)
            return;

        Settings.Default.userDivergeAlignmentName = this.AlignmentCombo.SelectedValue.ToString();
        Settings.Default.Save();

        // Get selection string
        string alignmentName = this.AlignmentCombo.SelectedValue.ToString();
        if (string.IsNullOrEmpty(alignmentName))
            return;

        // Check if it's in the drawing, make it Current
        Alignment al = this.Alignment;
        // Alignment is replaced only when the name was found and made current; otherwise the
        // previous value stays.
        if (AlignmentUtility.SetCurrentAlignmentFromName(alignmentName, ref al))
        {
            this.Alignment = al; // Update the Alignment property to the newly selected one
        }
    }

    /// <summary>
    /// Lets the user pick an alignment in the drawing, then selects it in the combo. Changing the
    /// index raises AlignmentCombo_SelectionChanged, which saves the choice.
    /// </summary>
    private void AlignmentImage_MouseDown(object sender, System.Windows.Input.MouseButtonEventArgs e)
    {
        Curve curve = null;
        string description = string.Empty;
        Alignment al = null;
        bool madeCurrent = false;
        StripingUtilityDWG.PromptUserForAlignment(ref curve, ref al, ref description, ref madeCurrent);
        OnAlignmentSelected(al);
    }

    /// <summary>
    /// Reloads alignment names from the drawing and reselects the current Alignment by name when
    /// one is set.
    /// </summary>
    private void ImageRefreshAlignment_MouseDown(object sender, System.Windows.Input.MouseButtonEventArgs e)
    {
        AlignmentUtility.SetAlignmentNames(this.AlignmentCombo);
        if (this.Alignment != null)
            AlignmentUtility.SetAlignmentComboboxSelection(this.AlignmentCombo, this.Alignment.Name);
    }

}
}
