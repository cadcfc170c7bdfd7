/*
 * Small themed window showing an xref name and a block name near a screen point. Its constructor
 * loads the dark or light theme dictionary from COLORTHEME and logs any failure; callers fill it
 * with SetText and position it with Move.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls.Primitives;
using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;


namespace APP.PeltelinSigns.Forms
{
    public partial class WindowBlock : Window
    {
        public WindowBlock()
        {
            try
            {
                InitializeComponent();
                string theme = int.Parse(Application.GetSystemVariable("COLORTHEME").ToString()) == 0 ? "ThemeDark" : "ThemeLight";
                string fileName = $"pack://application:,,,/Peltelin.Signs;component/Forms/{theme}.xaml";

                Resources.MergedDictionaries.Clear();
                Resources.MergedDictionaries.Add(new ResourceDictionary { Source = new Uri(fileName, UriKind.Absolute) });
            }
            catch (Exception e)
            {
                Common.LogUtility.Log("WindowBlock - WindowBlock: " + e.Message);
            }
        }

        /// <summary>
        /// Shows the xref and block names
        /// </summary>
        public void SetText(string xrefName, string blockName)
        {
            // Both labels are replaced on each call.
            XrefName.Content = xrefName;
            BlockName.Content = blockName;
        }

        /// <summary>
        /// Places the window offset from the given screen position
        /// </summary>
        public void Move(double x, double y)
        {
            // The window's top-left corner is offset 20 right and 50 down from the given point, in
            // WPF device-independent units; for (100, 200) it ends up at Left 120, Top 250.
            Left = x + 20;
            Top = y + 50;
        }
    }
}
