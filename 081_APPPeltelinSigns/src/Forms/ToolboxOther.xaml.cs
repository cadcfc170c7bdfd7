/*
 * A WPF toolbox tab hosted in AutoCAD that fills two layer combo boxes from the drawing's layers
 * and sends typed commands to the active document. SetLayers sorts the layer names naturally and
 * preselects the saved connector and jig layers. Most buttons clear PlacementGuide's command state
 * and then post an AutoCAD command string ending in a newline. The Quick button swaps this toolbox
 * for a modeless window. Several buttons are collapsed in the constructor, and their handlers have
 * empty bodies.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using AcAp = Autodesk.AutoCAD.ApplicationServices.Application;

namespace APP.PeltelinSigns.Forms
{
    /// <summary>
    /// Interaction logic for ToolboxOther.xaml
    /// </summary>
    public partial class ToolboxOther : UserControl
    {
        // Initialize the form
        public ToolboxOther()
        {
            try
            {
                // InitializeComponent must run first, because SetLayers and the visibility lines
                // below use the controls it creates.
                InitializeComponent();
                SignsCommon.UserControlUtility.SetTheme(this);
                SetLayers();

                // These collapsed buttons match the handlers with empty bodies at the end of the
                // class.
                btnMatchScale.Visibility = Visibility.Collapsed;
                btnUpdateStations.Visibility = Visibility.Collapsed;
                btnUpdatePayItems.Visibility = Visibility.Collapsed;
                btnChangeAllignments.Visibility = Visibility.Collapsed;
                btnCopyAssembly.Visibility = Visibility.Collapsed;
                btnMoveReferenceAttachment.Visibility = Visibility.Collapsed;
            }
            catch (Exception ex)
            {
                Common.LogUtility.LogEx(ex);
            }
            // The Loaded subscription sits outside the try, so it is attached even if theming or
            // layer loading throws.
            Loaded += Form_Loaded;
        }

        private void Form_Loaded(object sender, RoutedEventArgs e)
        {
        }

        /// <summary>
        /// SetLayers is public and can be called again to refresh the lists; the lists are cleared
        /// first so that repeated calls do not add duplicates.
        /// </summary>
        public void SetLayers()
        {
            try
            {
                string connectorLayer = Dralelin.Properties.Settings.Default.userConnectorLayer;
                string jigLayer = Dralelin.Properties.Settings.Default.userLabelJigLayer;

                cbConnectorLayer.Items.Clear();
                cbJigLayer.Items.Clear();

                List<string> layerlist = new List<string>();

                layerlist.AddRange(PeltelinSigns.LayersToList());
                // Natural ordering compares digit runs as numbers, so "Layer2" sorts before
                // "Layer10".
                var layerItems = layerlist.OrderBy(x => x, new Common.Forms.NaturalStringComparer()).ToList();
                foreach (string s in layerItems)
                {
                    cbConnectorLayer.Items.Add(s);
                    cbJigLayer.Items.Add(s);
                }

                // If the saved connector layer is not in the drawing, the combo text is left
                // unchanged, with no fallback.
                if (cbConnectorLayer.Items.Contains(connectorLayer))
                {
                    cbConnectorLayer.Text = connectorLayer;
                }
                if (cbJigLayer.Items.Contains(jigLayer))
                {
                    cbJigLayer.Text = jigLayer;
                }
                else
                {
                    // A missing saved jig layer falls back to "0", AutoCAD's default layer, which
                    // every drawing contains.
                    cbJigLayer.Text = "0";
                }
            }
            catch (Exception ex)
            {
                Common.LogUtility.LogEx(ex);
            }
        }

        private void btnConnect_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                PlacementGuide.ClearCommand();
                // The trailing "\n" acts as Enter, so the command runs instead of waiting at the
                // command prompt.
                Active.AcadDocument.PostCommand("FDOTCONNECTPANELPOST\n");
            }
            catch (Exception ex)
            {
                Common.LogUtility.LogEx(ex);
            }
        }

        private void btnCleanUp_Click(object sender, RoutedEventArgs e)
        {
            PeltelinSigns.ShowCleanUp();
        }

        private void btnGroupLabels_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                PlacementGuide.ClearCommand();
                // Unlike btnConnect_Click, this catch discards the exception without logging it.
                Active.AcadDocument.PostCommand("FDOTGROUPLABEL\n");
            }
            catch
            {
            }
        }

        private void btnUpdateAlignment_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Angle text that does not parse as a number is reset to "0.0" before the command
                // is posted; the parsed value is not used here.
                if (!double.TryParse(tbAngle.Text, out double angleDouble)) { tbAngle.Text = "0.0"; }
                PlacementGuide.ClearCommand();
                Active.AcadDocument.PostCommand("FDOTUPDATEALIGNMENT\n");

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
                Common.LogUtility.LogEx(ex);
            }
        }

        private void btnUnGroupLabels_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                PlacementGuide.ClearCommand();
                Active.AcadDocument.PostCommand("FDOTUNGROUPLABEL\n");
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
                Active.AcadDocument.PostCommand("FDOTCONNECTXREF\n");
            }
            catch
            {
            }
        }

        private void tbAngle_PreviewTextInput(object sender, TextCompositionEventArgs e)
        {
            try
            {
                double intN = 0;
                // e.Text is the chunk being typed or pasted. Only digits, '-' and '.' are kept, so
                // "12a" filters to "12". Because that differs from the input, the whole chunk is
                // rejected. The check covers characters only, so "--" still passes.
                string filteredData = new string(e.Text.Where(c => Char.IsDigit(c) || c == '-' || c == '.').ToArray());
                if (e.Text != filteredData)
                {
                    e.Handled = true;
                    return;
                }

                if (intN <= -360 || intN >= 360)
                {
                    e.Handled = true;
                }
            }
            catch (Exception ex)
            {
                Common.LogUtility.LogEx(ex);
                // Any exception blocks the input rather than letting unchecked text through.
                e.Handled = true;
            }
            return;
        }

        private void btnQuick_Click(object sender, RoutedEventArgs e)
        {
            // The Quick window is opened modeless first, and only then is the toolbox hidden.
            AcAp.ShowModelessWindow(SignsApp.peltelinSigns.windowQuick);
            SignsApp.peltelinSigns.toolboxPS.Visible = false;
        }

        /// <summary>
        /// Awaiting this returns once an empty delegate has run on the thread pool.
        /// </summary>
        private async Task DoWorkMatchScale() => await Task.Run(() =>
        {
        });

        private async Task DoNothing() => await Task.Run(() =>
        {
        });

        /// <summary>
        /// As an async void handler, it returns control to WPF at the await.
        /// </summary>
        private async void btnMatchScale_Click(object sender, RoutedEventArgs e)
        {
            await DoNothing();
        }

        private void btnUpdateStations_Click(object sender, RoutedEventArgs e)
        {

        }

        private void btnUpdatePayItems_Click(object sender, RoutedEventArgs e)
        {

        }

        private void btnChangeAlignments_Click(object sender, RoutedEventArgs e)
        {

        }

        private void btnCopyAssembly_Click(object sender, RoutedEventArgs e)
        {

        }

        private void btnMoveReferenceAttachment_Click(object sender, RoutedEventArgs e)
        {

        }
    }
}
