/*
 * Holds the palette set and the four user controls in static fields, and applies the light or dark
 * theme to them. MainUserForm either shows the existing palette again or builds a new one under a
 * document lock. Building disposes any old palette, subscribes to system-variable changes and
 * loads the pay-item database, and stops if the database is missing. It then creates the controls
 * and hosts the main one in an ElementHost. Themes follow COLORTHEME; SetThemes swaps the resource
 * dictionary on each control that exists.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.PlottingServices;
using Autodesk.AutoCAD.Windows;
using Autodesk.AutoCAD.Windows.ToolPalette;
using Autodesk.Windows;
using Autodesk.AutoCAD.DatabaseServices;
using System;
using System.Windows.Forms.Integration;
using System.Windows;
using PavementMarkingToolsCore.Properties;
using PavementMarkingToolsCore.Drawing;
using ComboBox = System.Windows.Controls.ComboBox;
using System.Windows.Controls;
using System.Windows.Media;
using TextBox = System.Windows.Controls.TextBox;
using CheckBox = System.Windows.Controls.CheckBox;
using MessageBox = System.Windows.MessageBox;
using Common;
using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;
using Rectangle = System.Drawing.Rectangle;

namespace PavementMarkingToolsCore
{
    public static class FormLoader
    {

        /// <summary>
        /// Static fields shared by every call; each stays null until a build reaches it.
        /// </summary>
        public static PaletteSet paletteset;
        public static mainuserform mainUC;
        public static StripingControl stripingUC;
        public static SeparationControl separationUC;
        public static DivergeControl divergeUC;
        public static System.Windows.Forms.Integration.ElementHost mainHost;

        /// <summary>
        /// Passing a pay item number always forces a full rebuild, so StripingControl is created
        /// with that number.
        /// </summary>
        public static void MainUserForm(string payItemNumber = null)
        {
            //create the main user form with the palette
            if (payItemNumber == null)
            {
                if (paletteset != null)
                {
                    paletteset.Visible = true;
                    mainUC.LoadStripe();
                    SetThemes();
                    return;
                }
            }
            // The build runs inside a document lock and a transaction that is committed only at
            // the end. The early return for a missing database disposes it uncommitted.
            using (Active.Document.LockDocument())
            using (Transaction tr = Active.Database.TransactionManager.StartTransaction())
            {
                AppSettings settings = new AppSettings();
                string title = string.Format("PELTELIN  Pavement Marking - {0}", settings.VersionName); // Palette title appears in the palette
                // The previous palette is hidden and disposed before a new one replaces it.
                if (paletteset != null)
                {
                    paletteset.Visible = false;
                    paletteset.Dispose();
                }
                // The fixed GUID identifies the palette set to AutoCAD, which uses it to keep the
                // palette's size and docking between sessions.
                paletteset = new PaletteSet(title, new Guid("1DFD71F4-FFD8-4347-9486-BC2DE8FB812E"));
                paletteset.Style = PaletteSetStyles.ShowCloseButton | PaletteSetStyles.ShowPropertiesMenu | PaletteSetStyles.Snappable
                    | PaletteSetStyles.ShowAutoHideButton; // Configure appearance and other properties.

                // Removing before adding keeps a single subscription even though this runs on
                // every rebuild.
                Application.SystemVariableChanged -= SysVarChanged;
                Application.SystemVariableChanged += SysVarChanged;

                PayitemDatabase database = Common.PayItemDBUtility.InitializePayItemDatabase();

                if (database == null)
                {
                    string message = "PayitemDB.xml file not found, file may be created using Entity Manager";
                    System.Windows.Forms.MessageBox.Show(message);
                    Common.LogUtility.Log("PBG - PlaceBlockGroupForm(): " + message);

                    // Clearing the field makes the next call attempt a full build again instead of
                    // just showing a palette.
                    paletteset = null;
                    settings = null;
                    return;
                }
                // Initialize user controls
                mainUC = new mainuserform();
                // All four controls are created on every rebuild, but only mainUC is placed in the
                // host here.
                stripingUC = new StripingControl(payItemNumber);
                separationUC = new SeparationControl();
                divergeUC = new DivergeControl();

                // Initlialize hosts
                mainHost = new System.Windows.Forms.Integration.ElementHost();
                mainHost.AutoSize = true;
                mainHost.Dock = System.Windows.Forms.DockStyle.Fill;
                mainHost.Child = mainUC;
                // Configure the palettesets
                paletteset.Add("PMT", mainHost);
                paletteset.Visible = true;
                mainUC.LoadStripe();
                SetThemes();
                LogUtility.Log("PELTELIN C3D PAVEMENT MARKINGS TOOL LOADED");

                tr.Commit();
            }
        }

        /// <summary>
        /// Reapplies themes when COLORTHEME changes; exceptions are logged so they do not escape
        /// the event handler.
        /// </summary>
        private static void SysVarChanged(object sender, SystemVariableChangedEventArgs e)
        {
            try
            {
                if (e.Name == "COLORTHEME" && e.Changed)
                    FormUtility.SetTheme();
            }
            catch (System.Exception ex)
            {
                LogUtility.LogEx(ex);
                LogUtility.Log("PeltelinSignsInitialize - SysVarChanged: " + ex.Message);
            }
        }

        public static string theme
        {
            get
            {
                // A value of 0 selects the dark theme and any other value, such as 1, the light
                // one; int.Parse throws if the variable's text is not an integer.
                if (int.Parse(Application.GetSystemVariable("COLORTHEME").ToString()) == 0)
                    return "ThemeDark.xaml";
                else
                    return "ThemeLight.xaml";
            }
        }

        public static void SetMainUCTheme(mainuserform uc)
        {
            // Clearing first makes a theme change replace the old dictionary instead of stacking a
            // second one.
            uc.Resources.MergedDictionaries.Clear();
            uc.Resources.MergedDictionaries.Add(new ResourceDictionary { Source = new Uri("pack://application:,,,/PavementMarkingToolsCore;component/Forms/" + theme, UriKind.Absolute) });
        }

        public static void SetStripingUCTheme(StripingControl uc)
        {
            uc.Resources.MergedDictionaries.Clear();
            uc.Resources.MergedDictionaries.Add(new ResourceDictionary { Source = new Uri("pack://application:,,,/PavementMarkingToolsCore;component/Forms/" + theme, UriKind.Absolute) });
        }

        public static void SetSeparationUCTheme(SeparationControl uc)
        {
            uc.Resources.MergedDictionaries.Clear();
            uc.Resources.MergedDictionaries.Add(new ResourceDictionary { Source = new Uri("pack://application:,,,/PavementMarkingToolsCore;component/Forms/" + theme, UriKind.Absolute) });
        }

        public static void SetDivergeUCTheme(DivergeControl uc)
        {
            uc.Resources.MergedDictionaries.Clear();
            uc.Resources.MergedDictionaries.Add(new ResourceDictionary { Source = new Uri("pack://application:,,,/PavementMarkingToolsCore;component/Forms/" + theme, UriKind.Absolute) });
        }

        /// <summary>
        /// Null checks skip controls not yet created, so this can run before the first build.
        /// </summary>
        public static void SetThemes()
        {
            if (mainUC != null)
                SetMainUCTheme(mainUC);
            if (stripingUC != null)
                SetStripingUCTheme(stripingUC);
            if (separationUC != null)
                SetSeparationUCTheme(separationUC);
            if (divergeUC != null)
                SetDivergeUCTheme(divergeUC);
        }
    }
}
