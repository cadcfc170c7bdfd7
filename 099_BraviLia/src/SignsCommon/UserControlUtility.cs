// 099's theme setter (namespace SignsCommon; 104's copy reads the other host's colour theme): merges the add-in's dark or
// light theme dictionary (Forms/ThemeDark.xaml or ThemeLight.xaml, by the Windows app theme) into a window's or a
// control's resources, in place of what they merged before.
using System;
using System.Windows;
using System.Windows.Controls;

namespace SignsCommon
{
    public static class UserControlUtility
    {
        private static ResourceDictionary Theme() => new ResourceDictionary
        {
            Source = new Uri(string.Format("pack://application:,,,/BraviLia;component/Forms/{0}",
                Common.ThemeUtility.IsWindowsInDarkMode() ? "ThemeDark.xaml" : "ThemeLight.xaml"), UriKind.Absolute),
        };

        public static void SetTheme(Window window)
        {
            try
            {
                window.Resources.MergedDictionaries.Clear();
                window.Resources.MergedDictionaries.Add(Theme());
            }
            catch (Exception ex)
            {
                Common.LogUtility.LogEx(ex);
            }
        }

        public static void SetTheme(UserControl userControl)
        {
            try
            {
                userControl.Resources.MergedDictionaries.Clear();
                userControl.Resources.MergedDictionaries.Add(Theme());
            }
            catch (Exception ex)
            {
                Common.LogUtility.LogEx(ex);
            }
        }
    }
}
