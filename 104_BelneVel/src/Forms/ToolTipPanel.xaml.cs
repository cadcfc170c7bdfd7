/*
 * User control whose constructor builds its XAML content, then replaces its merged resource
 * dictionaries with a dark or light theme file picked from AutoCAD's COLORTHEME variable; any
 * failure is logged instead of thrown, so the control is still created.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;

namespace BelneVel.Forms
{
    /// <summary>
    /// Interaction logic for ToolTipPanel.xaml
    /// </summary>
    public partial class ToolTipPanel : UserControl
    {
        public ToolTipPanel()
        {
            try
            {
                InitializeComponent();
                // A COLORTHEME of 0 picks the dark theme and any other integer picks the light
                // one; a value that does not parse throws into the catch.
                string theme = int.Parse(Application.GetSystemVariable("COLORTHEME").ToString()) == 0 ? "ThemeDark" : "ThemeLight";
                string fileName = $"pack://application:,,,/Peltelin.Signs;component/Forms/{theme}.xaml";

                Resources.MergedDictionaries.Clear();
                Resources.MergedDictionaries.Add(new ResourceDictionary { Source = new Uri(fileName, UriKind.Absolute) });
            }
            catch (Exception e)
            {
                Common.LogUtility.Log("ToolTipPanel - ToolTipPanel: " + e.Message);
            }
        }
    }
}
