/*
 * A WPF toolbox control for an AutoCAD add-in. It fills two layer combo boxes from a sorted layer
 * list and restores the saved layer choices. Each command button clears the placement guide's
 * current command and then posts a named command string to the active AutoCAD document. Errors are
 * logged in some handlers and silently dropped in others. The quick button opens another window
 * modelessly and hides the toolbox palette.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using Autodesk.AutoCAD.ApplicationServices;
using Common;
using Common.Forms;
using Autodesk.AutoCAD.Interop;
using BelneVel.Properties;

namespace BelneVel.Forms
{
    /// <summary>
    /// Interaction logic for ToolboxOther.xaml
    /// </summary>
    public partial class ToolboxOther : UserControl
    {
        public ToolboxOther()
        {
            try
            {
                // The combo boxes exist only after InitializeComponent, so SetLayers must run
                // after it. A failure is logged and the control is still constructed.
                InitializeComponent();
                UserControlUtility.SetTheme(this);
                SetLayers();
            }
            catch (Exception ex)
            {
                LogUtility.LogEx(ex);
            }
        }

        public void SetLayers()
        {
            try
            {
                // The saved layer names are read before the lists are cleared, so they can be
                // selected again after the lists are refilled.
                string connectorLayer = Settings.Default.userConnectorLayer;
                string jigLayer = Settings.Default.userLabelJigLayer;
                // Clearing first keeps repeated calls from adding the same layers twice.
                cbConnectorLayer.Items.Clear();
                cbJigLayer.Items.Clear();

                List<string> layerList = new List<string>();
                layerList.AddRange(BelneVel.Forms.PeltelinSigns.LayersToList());
                // Both combo boxes get the same list in the same order, sorted with the comparer.
                layerList = layerList.OrderBy(x => x, new NaturalStringComparer()).ToList();
                foreach (string layer in layerList)
                {
                    cbConnectorLayer.Items.Add(layer);
                    cbJigLayer.Items.Add(layer);
                }
                // A saved connector layer that is not in the list is not applied. A missing jig
                // layer falls back to layer "0".
                if (cbConnectorLayer.Items.Contains(connectorLayer)) cbConnectorLayer.Text = connectorLayer;
                if (cbJigLayer.Items.Contains(jigLayer)) cbJigLayer.Text = jigLayer;
                else cbJigLayer.Text = "0";
            }
            catch (Exception ex)
            {
                LogUtility.LogEx(ex);
            }
        }

        private void btnConnect_Click(object sender, RoutedEventArgs e)
        {
            try
             {
                // Every posting button calls ClearCommand first.
                PlacementGuide.ClearCommand();
                // The trailing newline acts as Enter on the AutoCAD command line, so the command
                // runs when AutoCAD processes the posted input.
                Active.AcadDocument.PostCommand("FDOTCONNECTPANELPOST" + "\n");
            }
            catch (Exception ex)
            {
                LogUtility.LogEx(ex);
            }
        }

        private void btnGroupLabels_Click(object sender, RoutedEventArgs e)
        {
            // Exceptions here are discarded without logging, unlike in the connect handler.
            try
            {
                PlacementGuide.ClearCommand();
                Active.AcadDocument.PostCommand("FDOTGROUPLABEL" + "\n");
            }
            catch
            {
            }
        }

        private void btnUpdateAlignment_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                double userAngle;
                // Text that does not parse as a number is replaced with "0.0" before the command
                // is posted.
                if (!double.TryParse(tbAngle.Text, out userAngle)) tbAngle.Text = "0.0";
                PlacementGuide.ClearCommand();
                Active.AcadDocument.PostCommand("FDOTUPDATEALIGNMENT" + "\n");
            }
            catch
            {
            }
        }

        private void btnRemoveAssocation_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                PlacementGuide.ClearCommand();
            }
            catch (Exception ex)
            {
                LogUtility.LogEx(ex);
            }
        }

        private void btnUnGroupLabels_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                PlacementGuide.ClearCommand();
                Active.AcadDocument.PostCommand("FDOTUNGROUPLABEL" + "\n");
            }
            catch
            {
            }
        }

        private void btnConnectXref_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                PlacementGuide.ClearCommand();
                Active.AcadDocument.PostCommand("FDOTCONNECTXREF" + "\n");
            }
            catch
            {
            }
        }

        private void tbAngle_PreviewTextInput(object sender, System.Windows.Input.TextCompositionEventArgs e)
        {
            try
            {
                double userAngle = 0;
                string textToCheck = e.Text;
                // Only the newly typed chunk is checked. For example, typing "a" filters to "",
                // which differs from "a", so the input is blocked, while "5" passes.
                string checkedText = new string(textToCheck.Where(c => Char.IsDigit(c) || c == '-' || c == '.').ToArray());
                if (textToCheck != checkedText)
                {
                    e.Handled = true;
                    return;
                }
                if (userAngle <= -360 || userAngle >= 360)
                {
                e.Handled = true;
                    return;
                }
            }
            catch (Exception ex)
            {
                LogUtility.LogEx(ex);
                // If the check itself throws, the input is rejected as well as logged.
                e.Handled = true;
            }
        }

        private void btnQuick_Click(object sender, RoutedEventArgs e)
        {
            // The window is shown modelessly, so AutoCAD stays usable while it is open.
            Autodesk.AutoCAD.ApplicationServices.Core.Application.ShowModelessWindow(SignsApp.peltelinSigns.windowQuick);
            SignsApp.peltelinSigns.toolboxPS.Visible = false;
        }
    }
}
