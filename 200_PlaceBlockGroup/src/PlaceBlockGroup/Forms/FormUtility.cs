/*
 * Reapplies the theme dictionary to the shared form in FormLoader.pbgForm, choosing dark when
 * COLORTHEME is 0 and light otherwise. FormLoader's system variable handler calls this method.
 * Exceptions are logged and not rethrown, so a theme failure does not escape that handler.
 */
using Common;
using System;
using System.Windows;
using AcApp = Autodesk.AutoCAD.ApplicationServices.Application;

namespace PlaceBlockGroup.Forms
{
    public static class FormUtility
    {


        public static void SetTheme()
        {
            try
            {
                string theme = string.Empty;

                if (int.Parse(AcApp.GetSystemVariable("COLORTHEME").ToString()) == 0)
                {
                    theme = "ThemeDark.xaml";
                }
                else
                {
                    theme = "ThemeLight.xaml";
                }

                // Before the first palette has been built there is no form, so only the variable
                // is read.
                if (FormLoader.pbgForm != null)
                {
                    FormLoader.pbgForm.Resources.MergedDictionaries.Clear();
                    FormLoader.pbgForm.Resources.MergedDictionaries.Add(new ResourceDictionary() { Source = new Uri("pack://application:,,,/PlaceBlockGroupC3D;component/Forms/" + theme, UriKind.Absolute) });
                }
            }
            catch (System.Exception ex)
            {
                LogUtility.LogEx(ex);
                LogUtility.LogError("PBG FormUtility - SetTheme: " + ex.Message);
            }


        }
    }
}
