/*
 * Code-behind for a settings window. Once loaded, it merges a dark theme dictionary when Windows
 * is in dark mode and logs any failure rather than throwing. A button passes old and new pay item
 * numbers, held in user settings, to PayItemUpdater under the key "PayItemNumber".
 */
namespace PlaceBlockGroup
{
    using System;
    using System.IO;
    using Bentley.Interop.MicroStationDGN;
    using Common;
    using ComboBox = System.Windows.Controls.ComboBox;
    using FileInfo = System.IO.FileInfo;
    using TextBox = System.Windows.Controls.TextBox;

    /// <summary>
    /// Interaction logic for ToolsSettingsForm.xaml
    /// </summary>
    public partial class ToolsSettingsForm
    {
        /// <summary>Constructor.</summary>
        public ToolsSettingsForm()
        {
            this.InitializeComponent();
            this.Loaded += this.Form_Loaded;
        }

        private void Form_Loaded(object sender, System.Windows.RoutedEventArgs e)
        {
            try
            {
                if (Common.ThemeUtility.IsWindowsInDarkMode())
                {
                    System.Diagnostics.Debug.WriteLine("Dark Mode");
                    // The pack URI names ThemeDark.xaml in another assembly, and a missing
                    // resource lands in the catch below.
                    Uri uri = new Uri("pack://application:,,,/PlaceCellGroupORD;component/Forms/ThemeDark.xaml", UriKind.Absolute);
                    this.Resources.MergedDictionaries.Add(new System.Windows.ResourceDictionary() { Source = uri }); 
                }
                else 
                {
                    System.Diagnostics.Debug.WriteLine("Light Mode");
                }
            }
            catch (Exception ex)
            {
                // The window still opens, with its default styling, when the theme cannot be
                // applied.
                Common.LogUtility.LogEx(ex);
            }
        }

        private void ButtonPayItemUpdate_Click(object sender, System.Windows.RoutedEventArgs e)
        {

            // The values come from saved user settings, not read here from any control.
            PayItemUpdater.Update("PayItemNumber",PlaceBlockGroup.Properties.Settings.Default.userPayItemNumberOld,PlaceBlockGroup.Properties.Settings.Default.userPayItemNumberNew);
        }
    }
}
