/*
 * WPF window whose striping, separation and diverge check boxes each, when checked, ask the
 * SerializeForms instance made in the constructor to load the matching set of controls.
 */
using System.Windows;
using System.Windows.Controls;
using Bentley.ECObjects.Schema;
using Bentley.DgnPlatformNET.Elements;
using Bentley.DgnPlatformNET;
using Path = System.IO.Path;

namespace PavementMarkingTool
{
    /// <summary>
    /// Interaction logic for OpenCommand.xaml
    /// </summary>
    public partial class OpenCommand : Window
    {
        private PMTSerialize pmtSerializer = new PMTSerialize();
        private SerializeForms settings;
        public OpenCommand()
        {
            this.InitializeComponent();
            // Each Checked handler below calls into settings, so it must be assigned before any
            // box can be checked.
            settings = new SerializeForms();
        }
        #region XAML Create Element Form
        /// <summary>
        /// Only loads controls; nothing here reacts to the box being cleared.
        /// </summary>
        private void StripingCheckBox_Checked(object sender, RoutedEventArgs e)
        {
            settings.loadStripingControls();
        }
        private void SeparationCheckBox_Checked(object sender, RoutedEventArgs e)
        {
            settings.loadSeparationControls();
        }
        private void DivergeCheckBox_Checked(object sender, RoutedEventArgs e)
        {
            settings.loadDivergeControls();
        }               
        private void AllElementsCheckBox_Checked(object sender, RoutedEventArgs e)
        {
        }
        #endregion
    }
}
