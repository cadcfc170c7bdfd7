/*
 * Code-behind for a toolbox panel that places sign labels in AutoCAD and saves or recalls named
 * sets of label settings. The constructor fills the layer and justification pickers, selects the
 * stored choices from Dralelin.Properties.Settings.Default and shows only the acad-prefixed
 * controls. The placement buttons clear the placement guide, check that at least one label field
 * is chosen and then post an AutoCAD command to the active document, so the placement itself runs
 * in that command. Load and save copy values between Settings.Default and the SignLabelSetting
 * entries in PeltelinSigns.labelSettings. Every handler reports through tbStep and HighlightStep
 * and logs exceptions instead of throwing.
 */
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Interop;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace APP.PeltelinSigns.Forms
{
    public partial class ToolboxLabel : UserControl
    {
        /// <summary>
        /// Layers are filled before the justification lists and the theme. If any step throws, the
        /// rest of the setup is skipped and only logged, but the Loaded handler is still attached
        /// because it sits outside the try.
        /// </summary>
        public ToolboxLabel()
        {
            try
            {
                InitializeComponent();
                SetLayers();

                cbPanelJustification.Items.Clear();
                cbPanelJustification.Items.Add("Left");
                cbPanelJustification.Items.Add("Center");
                cbPanelJustification.Items.Add("Right");
                // A stored justification is selected only if it matches one of the three added
                // strings exactly; otherwise no item matches.
                cbPanelJustification.SelectedValue = Dralelin.Properties.Settings.Default.userLabelPanelJustification;

                cbPostJustification.Items.Clear();
                cbPostJustification.Items.Add("Left");
                cbPostJustification.Items.Add("Center");
                cbPostJustification.Items.Add("Right");
                cbPostJustification.SelectedValue = Dralelin.Properties.Settings.Default.userLabelPostJustification;

                // The setting-name combo's bindings resolve against SignsApp.peltelinSigns.
                cbSettingName.DataContext = SignsApp.peltelinSigns;

                labelPanelLayer.Content = "Layer:";
                labelPostLayer.Content = "Layer:";
                labelPostCountLayer.Content = "Layer:";

                expanderSaveRecall.Visibility = Visibility.Visible;

                // Controls prefixed mstn are hidden and those prefixed acad are shown, which
                // leaves the text-style box, the group option and the arrow-direction label
                // visible.
                mstnLabelTextStyle.Visibility = Visibility.Collapsed;
                cbPanelTextStyle.Visibility = Visibility.Collapsed;
                acadLabelTextStyle.Visibility = Visibility.Visible;
                acadTextBoxTextStyle.Visibility = Visibility.Visible;
                acadLabelGroupLabels.Visibility = Visibility.Visible;
                acadCheckBoxUserGroupPanels.Visibility = Visibility.Visible;
                acadLabelArrowDirection.Visibility = Visibility.Visible;
                cbApp.Visibility = Visibility.Visible;

                // The justification pickers and their labels stay hidden, even though they were
                // filled and given a selection above.
                labelPostJustification.Visibility = Visibility.Collapsed;

                labelPanelJustification.Visibility = Visibility.Collapsed;
                cbPanelJustification.Visibility = Visibility.Collapsed;
                cbPostJustification.Visibility = Visibility.Collapsed;

                SignsCommon.UserControlUtility.SetTheme(this);
            }
            catch (Exception exp)
            {
                Common.LogUtility.Log("ToolboxLabel - ToolboxLabel: " + exp.Message);
            }

            Loaded += Form_Loaded;
        }

        /// <summary>
        /// Attached by the constructor and has no body.
        /// </summary>
        private void Form_Loaded(object sender, System.Windows.RoutedEventArgs e)
        {
        }

        /// <summary>
        /// Unlike the other two placement buttons, this one posts its command with no field check.
        /// </summary>
        private void btnPostCount_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                PlacementGuide.ClearCommand();

                // The trailing newline acts as Enter, so AutoCAD starts the command as if it were
                // typed at the command line.
                Active.AcadDocument.PostCommand("FDOTPOSTLABELCOUNT\n");
            }
            catch (Exception exp)
            {
                Common.LogUtility.Log("ToolboxLabel - btnPostCount_Click: " + exp.Message);
            }
        }

        private void btnPost_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                PlacementGuide.ClearCommand();

                // IsChecked is nullable, so only boxes that are explicitly unchecked count as off;
                // a box in the indeterminate state lets the command run.
                if (chkPostPayItem.IsChecked == false && chkPostStation.IsChecked == false && chkPostState.IsChecked == false)
                {
                    // The message and all three field labels flash red to gold to show what is
                    // missing, and no command is posted.
                    tbStep.Text = "Add at least one field.";
                    ToolboxCommon.HighlightStep(tbStep, "Foreground.Color", false);
                    ToolboxCommon.HighlightStep(lblPostPayItem, "Foreground.Color", false);
                    ToolboxCommon.HighlightStep(lblPostStation, "Foreground.Color", false);
                    ToolboxCommon.HighlightStep(lblPostState, "Foreground.Color", false);
                    return;
                }

                Active.AcadDocument.PostCommand("FDOTPOSTLABEL\n");
            }
            catch (Exception exp)
            {
                Common.LogUtility.Log("ToolboxLabel - btnPost_Click: " + exp.Message);
            }
        }

        private void btnPanel_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                PlacementGuide.ClearCommand();

                // The same rule applies to panels: name, size or state must be checked before
                // FDOTPANELLABEL is posted.
                if (chkPanelName.IsChecked == false && chkPanelSize.IsChecked == false && chkPanelState.IsChecked == false)
                {
                    tbStep.Text = "Add at least one field.";
                    ToolboxCommon.HighlightStep(tbStep, "Foreground.Color", false);
                    ToolboxCommon.HighlightStep(lblPanelName, "Foreground.Color", false);
                    ToolboxCommon.HighlightStep(lblPanelSize, "Foreground.Color", false);
                    ToolboxCommon.HighlightStep(lblPanelState, "Foreground.Color", false);
                    return;
                }

                Active.AcadDocument.PostCommand("FDOTPANELLABEL\n");
            }
            catch (Exception exp)
            {
                Common.LogUtility.Log("ToolboxLabel - btnPanel_Click: " + exp.Message);
            }
        }

        private void btnSettingLoad_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // The combo's text is checked, so a typed name passes this test as well as a
                // selected one.
                if (string.IsNullOrWhiteSpace(cbSettingName.Text))
                {
                    tbStep.Text = "Select setting.";
                    ToolboxCommon.HighlightStep(tbStep, "Foreground.Color", false);
                    ToolboxCommon.HighlightStep(bdrCbSettingName, "(Border.BorderBrush).(SolidColorBrush.Color)", false);
                    return;
                }

                // First throws if no saved setting has this exact name; the catch logs it and no
                // setting is changed. If names are duplicated, the first match wins.
                SignLabelSetting setting = PeltelinSigns.labelSettings.SignLabelSettings.First(a => a.Name == cbSettingName.Text);

                // Values are copied into the stored user settings, not into the controls.
                Dralelin.Properties.Settings.Default.userAddLabelShapes = setting.Shapes;
                Dralelin.Properties.Settings.Default.userGroupPanels = setting.Group;
                Dralelin.Properties.Settings.Default.userLabelDrag = setting.Drag;
                Dralelin.Properties.Settings.Default.userLabelTextStyle = setting.Style;

                Dralelin.Properties.Settings.Default.userLabelPanelName = setting.PanelName;
                Dralelin.Properties.Settings.Default.userLabelPanelSize = setting.PanelSize;
                Dralelin.Properties.Settings.Default.userLabelPanelState = setting.PanelState;
                // A saved layer that is not in the layer combo's current list falls back to "0".
                // The post and post-count layers below use the same check.
                if (cbPanelLayer.Items.Contains(setting.PanelLayer))
                    Dralelin.Properties.Settings.Default.userLabelPanelLayer = setting.PanelLayer;
                else
                    Dralelin.Properties.Settings.Default.userLabelPanelLayer = "0";
                Dralelin.Properties.Settings.Default.userLabelPanelSpacing = setting.PanelSpacing;

                Dralelin.Properties.Settings.Default.userLabelPostPayItem = setting.PostPayItem;
                Dralelin.Properties.Settings.Default.userLabelPostStation = setting.PostStation;
                Dralelin.Properties.Settings.Default.userLabelPostState = setting.PostState;
                if (cbPostLayer.Items.Contains(setting.PostLayer))
                    Dralelin.Properties.Settings.Default.userLabelPostLayer = setting.PostLayer;
                else
                    Dralelin.Properties.Settings.Default.userLabelPostLayer = "0";
                if (cbPostCountLayer.Items.Contains(setting.PostCountLayer))
                    Dralelin.Properties.Settings.Default.userLabelPostCountLayer = setting.PostCountLayer;
                else
                    Dralelin.Properties.Settings.Default.userLabelPostCountLayer = "0";
                Dralelin.Properties.Settings.Default.userLabelPostSpacing = setting.PostSpacing;

                tbStep.Text = "Settings loaded.";
                ToolboxCommon.HighlightStep(tbStep, "Foreground.Color", true);
            }
            catch (Exception exp)
            {
                Common.LogUtility.Log("ToolboxLabel - btnSettingLoad_Click: " + exp.Message);
            }
        }

        private void btnSettingSave_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                if (string.IsNullOrWhiteSpace(tbSettingName.Text))
                {
                    tbStep.Text = "Set name.";
                    ToolboxCommon.HighlightStep(tbStep, "Foreground.Color", false);
                    ToolboxCommon.HighlightStep(bdrTbSettingName, "(Border.BorderBrush).(SolidColorBrush.Color)", false);
                    return;
                }

                // The new setting is built from the stored user settings, not read from the
                // controls, so it captures only what has already reached Settings.Default.
                SignLabelSetting setting = new SignLabelSetting();
                setting.Name = tbSettingName.Text;
                setting.Shapes = Dralelin.Properties.Settings.Default.userAddLabelShapes;
                setting.Group = Dralelin.Properties.Settings.Default.userGroupPanels;
                setting.Drag = Dralelin.Properties.Settings.Default.userLabelDrag;
                setting.Style = Dralelin.Properties.Settings.Default.userLabelTextStyle;

                setting.PanelName = Dralelin.Properties.Settings.Default.userLabelPanelName;
                setting.PanelSize = Dralelin.Properties.Settings.Default.userLabelPanelSize;
                setting.PanelState = Dralelin.Properties.Settings.Default.userLabelPanelState;
                setting.PanelLayer = Dralelin.Properties.Settings.Default.userLabelPanelLayer;
                setting.PanelSpacing = Dralelin.Properties.Settings.Default.userLabelPanelSpacing;

                setting.PostPayItem = Dralelin.Properties.Settings.Default.userLabelPostPayItem;
                setting.PostStation = Dralelin.Properties.Settings.Default.userLabelPostStation;
                setting.PostState = Dralelin.Properties.Settings.Default.userLabelPostState;
                setting.PostLayer = Dralelin.Properties.Settings.Default.userLabelPostLayer;
                setting.PostCountLayer = Dralelin.Properties.Settings.Default.userLabelPostCountLayer;
                setting.PostSpacing = Dralelin.Properties.Settings.Default.userLabelPostSpacing;

                // The name box is cleared and success reported only if SaveSetting returns without
                // throwing.
                PeltelinSigns.labelSettings.SaveSetting(setting);
                tbSettingName.Text = string.Empty;

                tbStep.Text = "Settings saved.";
                ToolboxCommon.HighlightStep(tbStep, "Foreground.Color", true);
            }
            catch (Exception exp)
            {
                Common.LogUtility.Log("ToolboxLabel - btnSettingSave_Click: " + exp.Message);
            }
        }

        /// <summary>
        /// Rebuilds the three layer combos from PeltelinSigns.LayersToList and restores each stored
        /// choice. The constructor calls it before anything else.
        /// </summary>
        public void SetLayers()
        {
            try
            {
                // Stored names are read before the combos are cleared, so each earlier choice can
                // be restored afterwards.
                string panelLayer = Dralelin.Properties.Settings.Default.userLabelPanelLayer;
                string postLayer = Dralelin.Properties.Settings.Default.userLabelPostLayer;
                string postCountLayer = Dralelin.Properties.Settings.Default.userLabelPostCountLayer;

                cbPanelLayer.Items.Clear();
                cbPostLayer.Items.Clear();
                cbPostCountLayer.Items.Clear();

                List<string> layer = new List<string>();
                layer.AddRange(PeltelinSigns.LayersToList());

                // One list, ordered with NaturalStringComparer, fills all three combos, so they
                // offer the same layers in the same order.
                foreach (string s in layer.OrderBy(x => x, new Common.Forms.NaturalStringComparer()).ToList())
                {
                    cbPanelLayer.Items.Add(s);
                    cbPostLayer.Items.Add(s);
                    cbPostCountLayer.Items.Add(s);
                }

                // A stored layer missing from the list shows as "0". Only the combo text is set
                // here; the stored setting is not changed.
                if (cbPanelLayer.Items.Contains(panelLayer))
                    cbPanelLayer.Text = panelLayer;
                else
                    cbPanelLayer.Text = "0";

                if (cbPostLayer.Items.Contains(postLayer))
                    cbPostLayer.Text = postLayer;
                else
                    cbPostLayer.Text = "0";

                if (cbPostCountLayer.Items.Contains(postCountLayer))
                    cbPostCountLayer.Text = postCountLayer;
                else
                    cbPostCountLayer.Text = "0";
            }
            catch (Exception exp)
            {
                Common.LogUtility.Log("ToolboxLabel - SetLayers: " + exp.Message);
            }
        }

        /// <summary>
        /// Empties the panel spacing box whenever it gains focus, so the user types a fresh value
        /// instead of editing the old one.
        /// </summary>
        private void TbPanelTextBoxSpacing_GotFocus(object sender, RoutedEventArgs e)
        {
            tbPanelTextBoxSpacing.Text = string.Empty;
        }

        /// <summary>
        /// Same behaviour for the post spacing box.
        /// </summary>
        private void TbPostTextBoxSpacing_GotFocus(object sender, RoutedEventArgs e)
        {
            tbPostTextBoxSpacing.Text = string.Empty;
        }
    }
}
