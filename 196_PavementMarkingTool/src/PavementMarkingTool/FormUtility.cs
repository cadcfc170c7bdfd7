/*
 * Reapplies the dark or light theme dictionary, chosen from the current COLORTHEME value, to each
 * FormLoader control that exists. FormLoader.SysVarChanged calls it when the theme variable
 * changes. It does the same work as FormLoader.SetThemes, but it catches and logs any failure,
 * such as a non-numeric value or a missing resource, instead of throwing.
 */
using Autodesk.AutoCAD.ApplicationServices.Core;
using System;
using System.Windows;

namespace PavementMarkingTool
{
    public static class FormUtility
    {

        public static void SetTheme()
        {
            try
            {

                string theme = string.Empty;

                // Same mapping as FormLoader.theme: 0 selects the dark file and any other value
                // selects the light file.
                if (int.Parse(Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("COLORTHEME").ToString()) == 0)
                    theme = "ThemeDark.xaml";
                else
                    theme = "ThemeLight.xaml";

                // Each control's merged dictionaries are cleared before the new file is added, so
                // repeated theme changes replace the dictionary instead of stacking them.
                if (FormLoader.mainUC != null)
                {
                    FormLoader.mainUC.Resources.MergedDictionaries.Clear();
                    FormLoader.mainUC.Resources.MergedDictionaries.Add(new ResourceDictionary() { Source = new Uri("pack://application:,,,/PavementMarkingTool.C3D;component/Forms/" + theme, UriKind.Absolute) });
                }
                if (FormLoader.stripingUC != null)
                {
                    FormLoader.stripingUC.Resources.MergedDictionaries.Clear();
                    FormLoader.stripingUC.Resources.MergedDictionaries.Add(new ResourceDictionary() { Source = new Uri("pack://application:,,,/PavementMarkingTool.C3D;component/Forms/" + theme, UriKind.Absolute) });
                }
                if (FormLoader.separationUC != null)
                {
                    FormLoader.separationUC.Resources.MergedDictionaries.Clear();
                    FormLoader.separationUC.Resources.MergedDictionaries.Add(new ResourceDictionary() { Source = new Uri("pack://application:,,,/PavementMarkingTool.C3D;component/Forms/" + theme, UriKind.Absolute) });
                }
                if (FormLoader.divergeUC != null)
                {
                    FormLoader.divergeUC.Resources.MergedDictionaries.Clear();
                    FormLoader.divergeUC.Resources.MergedDictionaries.Add(new ResourceDictionary() { Source = new Uri("pack://application:,,,/PavementMarkingTool.C3D;component/Forms/" + theme, UriKind.Absolute) });
                }

            }
            catch (System.Exception ex)
            {

                // A failure is logged twice: first the full exception, then a prefixed message
                // line.
                Program.LogEx(ex);
                Program.Log("PeltelinSigns - SetTheme: " + ex.Message);

            }
        }
    }
    
}
