/*
 * User control that loads its XAML, then swaps in a theme dictionary chosen by AutoCAD's
 * COLORTHEME value, 0 giving the dark file and anything else the light one; errors are only
 * logged.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;

namespace BelneVel.Forms
{
    /// <summary>
    /// Interaction logic for ToolTipPost.xaml
    /// </summary>
    public partial class ToolTipPost : UserControl
    {
        public ToolTipPost()
        {
            try
            {
                InitializeComponent();
                string theme = int.Parse(Application.GetSystemVariable("COLORTHEME").ToString()) == 0 ? "ThemeDark" : "ThemeLight";
                string fileName = $"pack://application:,,,/Peltelin.Signs;component/Forms/{theme}.xaml";

                // Clear drops any dictionaries merged in the XAML, so the theme file is the only
                // merged dictionary left.
                Resources.MergedDictionaries.Clear();
                Resources.MergedDictionaries.Add(new ResourceDictionary { Source = new Uri(fileName, UriKind.Absolute) });
            }
            catch (Exception e)
            {
                Common.LogUtility.Log("ToolTipPost - ToolTipPost: " + e.Message);
            }
        }
    }
}
