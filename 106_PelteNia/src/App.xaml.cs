/*
 * Keeps program-wide static lists and a single main window instance, and at startup imports
 * settings from Settings.xml beside the executable.
 */
using System;
using System.Collections.Generic;
using System.Windows;

namespace PelteNia
{
    /// <summary>
    /// Interaction logic for App.xaml
    /// </summary>
    public partial class App : Application
    {
        internal static List<CatalogCategoryItem> catalogCategoryItems = new List<CatalogCategoryItem>();
        internal static List<StructureItem> structureItems = new List<StructureItem>();
        internal static List<PipeItem> pipeItems = new List<PipeItem>();
        internal static List<string> pipeDiameters = new List<string>();
        internal static MainWindow mainWindow = new MainWindow();

        private void StartUp(object sender, StartupEventArgs e)
        {
            // The path is joined by plain concatenation, so it relies on BaseDirectory ending with
            // a directory separator.
            CatalogCategory.Import(AppDomain.CurrentDomain.BaseDirectory + "Settings.xml");
        }

    }

}
