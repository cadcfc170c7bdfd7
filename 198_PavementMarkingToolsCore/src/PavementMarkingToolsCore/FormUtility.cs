/*
 * Applies a dark or light WPF theme to the shared user controls held in FormLoader, following
 * AutoCAD's COLORTHEME system variable. The theme file name is chosen once. Each of the four
 * controls that already exists then has its merged dictionaries replaced by a pack URI to that
 * file under Forms. Controls that are still null are skipped and get no theme from this call. Any
 * failure, such as an unparsable variable, is logged and leaves the themes unchanged.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.ApplicationServices.Core;
using Common;
using System;
using System.Windows;

namespace PavementMarkingToolsCore
{
    public static class FormUtility
    {
        public static void SetTheme()
        {
            try
            {
                string s = string.Empty;
                // A value of 0 picks the dark file and any other integer picks the light one; a
                // non-integer makes int.Parse throw before any control is touched.
                if (int.Parse(Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("COLORTHEME").ToString()) == 0)
                    s = "ThemeDark.xaml";
                else s = "ThemeLight.xaml";

                if (FormLoader.mainUC != null)
                {
                    // Clearing first keeps repeated calls from stacking dictionaries, but it also
                    // drops any other merged dictionary on the control.
                    FormLoader.mainUC.Resources.MergedDictionaries.Clear();
                    FormLoader.mainUC.Resources.MergedDictionaries.Add(new ResourceDictionary() { Source = new Uri("pack://application:,,,/PavementMarkingToolsCore;component/Forms/" + s, UriKind.Absolute) });
                }

                if (FormLoader.stripingUC != null)
                {
                    FormLoader.stripingUC.Resources.MergedDictionaries.Clear();
                    FormLoader.stripingUC.Resources.MergedDictionaries.Add(new ResourceDictionary() { Source = new Uri("pack://application:,,,/PavementMarkingToolsCore;component/Forms/" + s, UriKind.Absolute) });
                }

                if (FormLoader.separationUC != null)
                {
                    FormLoader.separationUC.Resources.MergedDictionaries.Clear();
                    FormLoader.separationUC.Resources.MergedDictionaries.Add(new ResourceDictionary() { Source = new Uri("pack://application:,,,/PavementMarkingToolsCore;component/Forms/" + s, UriKind.Absolute) });
                }

                if (FormLoader.divergeUC != null)
                {
                    FormLoader.divergeUC.Resources.MergedDictionaries.Clear();
                    FormLoader.divergeUC.Resources.MergedDictionaries.Add(new ResourceDictionary() { Source = new Uri("pack://application:,,,/PavementMarkingToolsCore;component/Forms/" + s, UriKind.Absolute) });
                }
            }
            catch (Exception ex)
            { LogUtility.LogEx(ex); LogUtility.Log("PeltelinSigns - SetTheme: " + ex.Message); }
        }
    }
}
