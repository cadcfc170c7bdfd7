/*
 * Code-behind for a label toolbox panel in AutoCAD that fills its layer and justification lists,
 * starts label commands, and saves or recalls named label settings. Its state lives in
 * Properties.Settings.Default. Loading a setting copies a SignLabelSetting into those fields, and
 * saving copies them back out into a new one. The command buttons only validate input before
 * posting an AutoCAD command. Every handler catches and logs its own exceptions, and feedback goes
 * to tbStep with a flash from ToolboxCommon.HighlightStep.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.Interop;
using Common;
using Common.Forms;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;

namespace BelneVel.Forms
{
    public partial class ToolboxLabel : UserControl
    {
        /// <summary>
        /// Fills the lists before choosing selections, so saved values can match existing items. It
        /// then shows the AutoCAD controls and hides the mstn and justification ones. An exception
        /// stops setup partway and is only logged.
        /// </summary>
        public ToolboxLabel()
        {
            try
            {
                InitializeComponent();

                // Must follow InitializeComponent, which creates the layer combo boxes this call
                // fills.
                SetLayers();

                cbPanelJustification.Items.Clear();
                cbPanelJustification.Items.Add("Left");
                cbPanelJustification.Items.Add("Center");
                cbPanelJustification.Items.Add("Right");
                // The selection is set after the three items exist. A saved value not among them
                // leaves nothing selected.
                cbPanelJustification.SelectedValue = Properties.Settings.Default.userLabelPanelJustification;

                cbPostJustification.Items.Clear();
                cbPostJustification.Items.Add("Left");
                cbPostJustification.Items.Add("Center");
                cbPostJustification.Items.Add("Right");
                cbPostJustification.SelectedValue = Properties.Settings.Default.userLabelPostJustification;

                // The setting name list takes the shared SignsApp.peltelinSigns object as its data
                // context.
                cbSettingName.DataContext = SignsApp.peltelinSigns;

                labelPanelLayer.Content = "Layer:";
                labelPostLayer.Content = "Layer:";
                labelPostCountLayer.Content = "Layer:";

                expanderSaveRecall.Visibility = Visibility.Visible;

                mstnLabelTextStyle.Visibility = Visibility.Collapsed;
                cbPanelTextStyle.Visibility = Visibility.Collapsed;

                acadLabelTextStyle.Visibility = Visibility.Visible;
                acadTextBoxTextStyle.Visibility = Visibility.Visible;

                //AddInGroupPanels
                acadLabelGroupLabels.Visibility = Visibility.Visible;
                acadCheckBoxUserGroupPanels.Visibility = Visibility.Visible;

                //ArrowDirection
                acadLabelArrowDirection.Visibility = Visibility.Visible;
                cbApp.Visibility = Visibility.Visible;

                // The justification selectors filled above are hidden here.
                labelPostJustification.Visibility = Visibility.Collapsed;
                labelPanelJustification.Visibility = Visibility.Collapsed;
                cbPanelJustification.Visibility = Visibility.Collapsed;
                cbPostJustification.Visibility = Visibility.Collapsed;

                // Applied last, after every visibility change.
                UserControlUtility.SetTheme(this);
            }
            catch (Exception e)
            {
                LogUtility.Log("ToolboxLabel - ToolboxLabel: " + e.Message);
            }
        }

        private void btnPostCount_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Clears any pending PlacementGuide command before the new one is posted.
                PlacementGuide.ClearCommand();
                // The trailing newline acts as Enter, so AutoCAD runs the command as soon as it
                // arrives.
                Active.AcadDocument.PostCommand("FDOTPOSTLABELCOUNT\n");
            }
            catch (System.Exception ex)
            {
                Common.LogUtility.Log("ToolboxLabel - btnPostCount_Click: " + ex.Message);
            }
        }

        private void btnPost_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                PlacementGuide.ClearCommand();

                //check for at least one available field
                if (chkPostPayItem.IsChecked == false && chkPostStation.IsChecked == false && chkPostState.IsChecked == false)
                {
                    // Reached only when all three boxes are unchecked. IsChecked is a nullable
                    // bool, so an indeterminate box counts as chosen.
                    tbStep.Text = "Add at least one field.";
                    ///error feedback
                    ToolboxCommon.HighlightStep(tbStep, "Foreground.Color", false);
                    // Flashes the three post field labels red to gold to point at the missing
                    // choice.
                    ToolboxCommon.HighlightStep(lblPostPayItem, "Foreground.Color", false);
                    ToolboxCommon.HighlightStep(lblPostStation, "Foreground.Color", false);
                    ToolboxCommon.HighlightStep(lblPostState, "Foreground.Color", false);
                    return;
                }

                // Posted only after the field check passes.
                Active.AcadDocument.PostCommand("FDOTPOSTLABEL\n");
            }
            catch (System.Exception ex)
            {
                Common.LogUtility.Log("ToolboxLabel - btnPost_Click: " + ex.Message);
            }
        }

        private void btnPanel_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                PlacementGuide.ClearCommand();

                //check for at least one available field
                if (chkPanelName.IsChecked == false && chkPanelSize.IsChecked == false && chkPanelState.IsChecked == false)
                {
                    // Applies the same rule as for posts, over the panel name, size and state
                    // fields.
                    tbStep.Text = "Add at least one field.";
                    ///error feedback
                    ToolboxCommon.HighlightStep(tbStep, "Foreground.Color", false);
                    ToolboxCommon.HighlightStep(lblPanelName, "Foreground.Color", false);
                    ToolboxCommon.HighlightStep(lblPanelSize, "Foreground.Color", false);
                    ToolboxCommon.HighlightStep(lblPanelState, "Foreground.Color", false);
                    return;
                }

                Active.AcadDocument.PostCommand("FDOTPANELLABEL\n");
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxLabel - btnPanel_Click: " + ex.Message);
            }
        }

        private void btnSettingLoad_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // An empty or whitespace name flashes the combo box border and loads nothing.
                if (string.IsNullOrWhiteSpace(cbSettingName.Text))
                {
                    tbStep.Text = "Select setting.";
                    ///error feedback
                    ToolboxCommon.HighlightStep(tbStep, "Foreground.Color", false);
                    ToolboxCommon.HighlightStep(bdrCbSettingName, "(Border.BorderBrush).(SolidColorBrush.Color)", false);
                    return;
                }

                // First throws when no stored setting has this name, and the catch logs it before
                // any field is changed. If names are duplicated, the first match wins.
                SignLabelSetting setting = PeltelinSigns.labelSettings.SignLabelSettings.First(a => a.Name == cbSettingName.Text);
                //required fields
                Properties.Settings.Default.userAddLabelShapes = setting.Shapes;
                Properties.Settings.Default.userGroupPanels = setting.Group;
                Properties.Settings.Default.userLabelDrag = setting.Drag;
                Properties.Settings.Default.userLabelTextStyle = setting.Style;
                Properties.Settings.Default.userLabelPanelName = setting.PanelName;
                Properties.Settings.Default.userLabelPanelSize = setting.PanelSize;
                Properties.Settings.Default.userLabelPanelState = setting.PanelState;
                // A layer missing from the current layer list falls back to layer "0". The same
                // rule applies to the post and post count layers below.
                if (cbPanelLayer.Items.Contains(setting.PanelLayer)) Properties.Settings.Default.userLabelPanelLayer = setting.PanelLayer;
                else Properties.Settings.Default.userLabelPanelLayer = "0";
                Properties.Settings.Default.userLabelPanelSpacing = setting.PanelSpacing;
                Properties.Settings.Default.userLabelPostPayItem = setting.PostPayItem;
                Properties.Settings.Default.userLabelPostStation = setting.PostStation;
                Properties.Settings.Default.userLabelPostState = setting.PostState;
                if (cbPostLayer.Items.Contains(setting.PostLayer)) Properties.Settings.Default.userLabelPostLayer = setting.PostLayer;
                else Properties.Settings.Default.userLabelPostLayer = "0";
                if (cbPostCountLayer.Items.Contains(setting.PostCountLayer)) Properties.Settings.Default.userLabelPostCountLayer = setting.PostCountLayer;
                else Properties.Settings.Default.userLabelPostCountLayer = "0";
                Properties.Settings.Default.userLabelPostSpacing = setting.PostSpacing;

                // This handler changes only the settings fields and does not set any control
                // directly.
                tbStep.Text = "Settings loaded.";
                ///success feedback
                ToolboxCommon.HighlightStep(tbStep, "Foreground.Color", true);
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxLabel - btnSettingLoad_Click: " + ex.Message);
            }
        }

        private void btnSettingSave_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Saving needs a name. The stored values come from Settings.Default, not from the
                // controls.
                if (string.IsNullOrWhiteSpace(tbSettingName.Text))
                {
                    tbStep.Text = "Set name.";
                    ///error feedback
                    ToolboxCommon.HighlightStep(tbStep, "Foreground.Color", false);
                    ToolboxCommon.HighlightStep(bdrTbSettingName, "(Border.BorderBrush).(SolidColorBrush.Color)", false);
                    return;
                }
                SignLabelSetting setting = new SignLabelSetting
                {
                    Name = tbSettingName.Text,
                    //required fields
                    Shapes = Properties.Settings.Default.userAddLabelShapes,
                    Group = Properties.Settings.Default.userGroupPanels,
                    Drag = Properties.Settings.Default.userLabelDrag,
                    Style = Properties.Settings.Default.userLabelTextStyle,
                    PanelName = Properties.Settings.Default.userLabelPanelName,
                    PanelSize = Properties.Settings.Default.userLabelPanelSize,
                    PanelState = Properties.Settings.Default.userLabelPanelState,
                    PanelLayer = Properties.Settings.Default.userLabelPanelLayer,
                    PanelSpacing = Properties.Settings.Default.userLabelPanelSpacing,
                    PostPayItem = Properties.Settings.Default.userLabelPostPayItem,
                    PostStation = Properties.Settings.Default.userLabelPostStation,
                    PostState = Properties.Settings.Default.userLabelPostState,
                    PostLayer = Properties.Settings.Default.userLabelPostLayer,
                    PostCountLayer = Properties.Settings.Default.userLabelPostCountLayer,
                    PostSpacing = Properties.Settings.Default.userLabelPostSpacing
                };
                // The name box is cleared only if SaveSetting returns without throwing.
                PeltelinSigns.labelSettings.SaveSetting(setting);
                tbSettingName.Text = string.Empty;
                tbStep.Text = "Settings saved.";
                ///success feedback
                ToolboxCommon.HighlightStep(tbStep, "Foreground.Color", true);
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxLabel - btnSettingSave_Click: " + ex.Message);
            }
        }

        /// <summary>
        /// Rebuilds the three layer lists from PeltelinSigns.LayersToList and reselects the saved
        /// layers. It is public and is also called from the constructor.
        /// </summary>
        public void SetLayers()
        {
            try
            {
                // The saved names are read before the lists are cleared, so they are at hand to
                // reselect once the lists are refilled.
                string userLabelPanelLayer = Properties.Settings.Default.userLabelPanelLayer;
                string userLabelPostLayer = Properties.Settings.Default.userLabelPostLayer;
                string userLabelPostCountLayer = Properties.Settings.Default.userLabelPostCountLayer;
                cbPanelLayer.Items.Clear();
                cbPostLayer.Items.Clear();
                cbPostCountLayer.Items.Clear();

                // Retrieve all layer names
                var layerNames = new List<string>();
                layerNames.AddRange(PeltelinSigns.LayersToList());
                // Sorted once with NaturalStringComparer, so all three lists share the same order.
                layerNames = layerNames.OrderBy(x => x, new NaturalStringComparer()).ToList();

                foreach (var layerName in layerNames)
                {
                    cbPanelLayer.Items.Add(layerName);
                    cbPostLayer.Items.Add(layerName);
                    cbPostCountLayer.Items.Add(layerName);
                }
                // A saved layer absent from the new list shows as "0" instead.
                if (cbPanelLayer.Items.Contains(userLabelPanelLayer)) cbPanelLayer.Text = userLabelPanelLayer;
                else cbPanelLayer.Text = "0";
                if (cbPostLayer.Items.Contains(userLabelPostLayer)) cbPostLayer.Text = userLabelPostLayer;
                else cbPostLayer.Text = "0";
                if (cbPostCountLayer.Items.Contains(userLabelPostCountLayer)) cbPostCountLayer.Text = userLabelPostCountLayer;
                else cbPostCountLayer.Text = "0";
            }
            catch (Exception e)
            {
                LogUtility.Log("ToolboxLabel - SetLayers: " + e.Message);
            }
        }

        private void TbPanelTextBoxSpacing_GotFocus(object sender, RoutedEventArgs e)
        {
            // Focusing the box empties it, so the user types a fresh spacing rather than editing
            // the old one.
            tbPanelTextBoxSpacing.Text = string.Empty;
        }

        private void TbPostTextBoxSpacing_GotFocus(object sender, RoutedEventArgs e)
        {
            // Does the same for the post spacing box.
            tbPostTextBoxSpacing.Text = string.Empty;
        }
    }
}
