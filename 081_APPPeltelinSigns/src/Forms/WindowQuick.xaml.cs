/*
 * Floating quick-access window for the signs tools inside AutoCAD. On creation it loads a dark or
 * light resource dictionary to match AutoCAD's COLORTHEME setting. Most buttons first call
 * PlacementGuide.ClearCommand and then post a named command to the active document's command line.
 * Other handlers switch to the toolbox, hide the window or let it be dragged. Errors are logged
 * instead of being rethrown.
 */
using Autodesk.AutoCAD.Interop;
using Common;
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using static Autodesk.AutoCAD.ApplicationServices.Core.Application;

namespace APP.PeltelinSigns.Forms
{
    public partial class WindowQuick : Window
    {
        public WindowQuick()
        {
            try
            {
                InitializeComponent();

                string appColorTheme = string.Empty;

                // COLORTHEME 0 picks ThemeDark.xaml, and any other number picks ThemeLight.xaml. A
                // value that is not a number makes int.Parse throw, which is logged, and the
                // current dictionaries are left as they are.
                string valueColorTheme = GetSystemVariable("COLORTHEME").ToString();
                if (int.Parse(valueColorTheme) == 0)
                {
                    appColorTheme = "ThemeDark.xaml";
                }
                else
                {
                    appColorTheme = "ThemeLight.xaml";
                }

                // Clearing first keeps exactly one theme dictionary merged, so the old theme's
                // keys cannot override the new one.
                Resources.MergedDictionaries.Clear();
                Resources.MergedDictionaries.Add(new ResourceDictionary
                {
                    Source = new Uri("pack://application:,,,/Peltelin.Signs;component/Forms/" + appColorTheme, UriKind.Absolute)
                });
                
            }
            catch (Exception ex)
            {
                LogUtility.Log("WindowQuick - WindowQuick: " + ex.Message);
            }
        }

        private void btnGroup_Click(object sender, RoutedEventArgs e)
        {
            try
            {              
                // The posted command waits in AutoCAD's queue, so clearing the placement guide's
                // command first stops it from interfering with the new one.
                PlacementGuide.ClearCommand();
                // The trailing newline acts as Enter, so the command runs instead of waiting as
                // typed text.
                Active.AcadDocument.PostCommand("FDOTGROUPLABEL\n");
            }
            catch (Exception ex)
            {
                LogUtility.Log("WindowQuick - btnGroup_Click: " + ex.Message);
            }
        }

        private void btnUngroup_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                PlacementGuide.ClearCommand();
                Active.AcadDocument.PostCommand("FDOTUNGROUPLABEL\n");
            }
            catch (Exception ex)
            {
                LogUtility.Log("WindowQuick - btnUngroup_Click: " + ex.Message);
            }
        }

        private void btnToolbox_Click(object sender, RoutedEventArgs e)
        {
            // Showing the toolbox and hiding this window keeps only one of the two panels visible.
            SignsApp.peltelinSigns.toolboxPS.Visible = true;
            Hide();
        }

        private void Window_MouseDown(object sender, MouseButtonEventArgs e)
        {
            if (e.LeftButton == MouseButtonState.Pressed)
            {
                // DragMove works only while the left button is held, so the check avoids an
                // exception on other buttons.
                DragMove();
            }
        }

        private void buttonClose_Click(object sender, RoutedEventArgs e)
        {
            // Hide keeps this window instance so it can be shown again, whereas Close would end
            // it.
            Hide();
        }

        private void btnConnect_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                PlacementGuide.ClearCommand();
                Active.AcadDocument.PostCommand("FDOTCONNECTPANELPOST\n");
            }
            catch (Exception ex)
            {
                LogUtility.Log("WindowQuick - btnConnect_Click: " + ex.Message);
            }
        }

        private void btnLabelPanel_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                PlacementGuide.ClearCommand();
                Active.AcadDocument.PostCommand("FDOTPANELLABEL\n");
            }
            catch (Exception ex)
            {
                LogUtility.Log("WindowQuick - btnLabelPanel_Click: " + ex.Message);
            }
        }

        private void btnLabelPost_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                PlacementGuide.ClearCommand();
                Active.AcadDocument.PostCommand("FDOTPOSTLABEL\n");
            }
            catch (Exception ex)
            {
                LogUtility.Log("WindowQuick - btnLabelPost_Click: " + ex.Message);
            }
        }
    }
}
