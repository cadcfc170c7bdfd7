/*
 * Reapplies the dark or light resource dictionary to FormLoader.pbgForm, using the same rule of
 * COLORTHEME 0 for dark and anything else for light. Nothing happens when the form is not built,
 * and errors are logged rather than thrown.
 */
using System;
using static Common.LogUtility;

namespace PlaceBlockGroupCore.Forms
{
    public static class FormUtility
    {
        public static void SetTheme()
        {
            try
            {
                string theme = string.Empty;

                if (int.Parse(Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("COLORTHEME").ToString()) == 0)
                    theme = "ThemeDark.xaml";
                else
                    theme = "ThemeLight.xaml";


                if (FormLoader.pbgForm != null)
                {
                    FormLoader.pbgForm.Resources.MergedDictionaries.Clear();
                    FormLoader.pbgForm.Resources.MergedDictionaries.Add(new System.Windows.ResourceDictionary { Source = new Uri("pack://application:,,,/PlaceBlockGroupCore;component/Forms/" + theme, UriKind.Absolute) });
                }

            }
            catch (System.Exception ex)
            {
                LogEx(ex);
                LogError("PBG FormUtility - SetTheme: " + ex.Message);
            }
        }

    }
}
