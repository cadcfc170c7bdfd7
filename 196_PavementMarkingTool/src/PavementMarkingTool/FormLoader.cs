/*
 * Creates and shows the palette set that hosts the tool's WPF user controls inside AutoCAD, and
 * keeps their dark or light resource dictionary in step with the COLORTHEME system variable.
 * MainUserForm builds the palette once and keeps it and its controls in static fields. Later calls
 * with no pay item number just reshow it, reload the stripe and reapply themes. The control fields
 * are shared with FormUtility.SetTheme, which SysVarChanged calls when COLORTHEME changes.
 * SetThemes themes whichever of the four controls have been created.
 */
using System;
using System.Windows.Forms.Integration;
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Windows;
using Common;
using System.Windows;
using ResourceDictionary = System.Windows.ResourceDictionary;

namespace PavementMarkingTool
{
    public static class FormLoader
    {
        /// <summary>
        /// The single palette set. It stays null until a build gets past the pay item database
        /// check, and is set back to null when that check fails, so the next call runs the full
        /// build again.
        /// </summary>
        public static Autodesk.AutoCAD.Windows.PaletteSet paletteset;
        /// <summary>
        /// Control instances shared with FormUtility.SetTheme and SetThemes. Only mainUC is placed
        /// in the palette here; the other three are created alongside it.
        /// </summary>
        public static mainuserform mainUC;
        public static StripingControl stripingUC;
        public static SeparationControl separationUC;
        public static DivergeControl divergeUC;
        public static ElementHost mainHost;

        /// <summary>
        /// Reshows the existing palette when payItemNumber is null and a palette already exists. A
        /// non-null pay item number always rebuilds the palette set and all four controls, passing
        /// the number to the new StripingControl.
        /// </summary>
        public static void MainUserForm(string payItemNumber = null)
        {
            if (payItemNumber == null)
            {
                if (FormLoader.paletteset != null)
                {
                    FormLoader.paletteset.Visible = true;
                    mainUC.LoadStripe();
                    SetThemes();
                    return;
                }
            }


            // The build runs under a document lock and a transaction. The transaction is committed
            // only at the end of the success path; the early return leaves it uncommitted when the
            // using block disposes it.
            using (Active.Document.LockDocument())
            {
                using (Transaction trans = Active.Database.TransactionManager.StartTransaction())
                {
                    AppSettings settings = new AppSettings();

                    string paletteSetName = $"PELTELIN  Pavement Marking - {settings.VersionName}";

                    paletteset = new PaletteSet(paletteSetName)
                    {
                        Style = PaletteSetStyles.ShowAutoHideButton | PaletteSetStyles.ShowCloseButton | PaletteSetStyles.ShowPropertiesMenu | PaletteSetStyles.NameEditable
                    };

                    // Removing the handler before adding it keeps exactly one subscription across
                    // rebuilds. SysVarChanged is a static method, so the new delegate compares
                    // equal to the one added on an earlier build.
                    Autodesk.AutoCAD.ApplicationServices.Core.Application.SystemVariableChanged -= new Autodesk.AutoCAD.ApplicationServices.SystemVariableChangedEventHandler(SysVarChanged);
                    Autodesk.AutoCAD.ApplicationServices.Core.Application.SystemVariableChanged += new Autodesk.AutoCAD.ApplicationServices.SystemVariableChangedEventHandler(SysVarChanged);

                    PayitemDatabase payitemDb = Common.PayItemDBUtility.InitializePayItemDatabase();
                    // With no database, the palette set created above is dropped without ever
                    // being shown. Clearing the field makes the next call rebuild instead of
                    // reshowing an empty palette.
                    if (payitemDb == null)
                    {
                        string message = "Could not find the pay item database. Check that the pay item database exists and running program again.";
                        System.Windows.Forms.MessageBox.Show(message);
                        Program.Log("PBG - PlaceBlockGroupForm(): " + message);
                        paletteset = null;
                        settings = null;
                        return;
                    }

                    mainUC = new mainuserform();
                    stripingUC = new StripingControl(payItemNumber);
                    separationUC = new SeparationControl();
                    divergeUC = new DivergeControl();


                    // Create the host for our UserControl to reside and attach to paletteset
                    mainHost = new ElementHost();
                    // Docking to Fill lets the hosted WPF control take the whole palette area. The
                    // control is added as a tab named "PMT".
                    mainHost.AutoSize = true;
                    mainHost.Dock = System.Windows.Forms.DockStyle.Fill;
                    mainHost.Child = mainUC;
                    paletteset.Add("PMT", mainHost);
                    paletteset.Visible = true;
                    // The stripe is loaded and themes are applied after the palette becomes
                    // visible, the same order the reshow path uses.
                    mainUC.LoadStripe();
                    SetThemes();

                    Program.Log("PELTELIN C3D PAVEMENT MARKINGS TOOL LOADED");
                    trans.Commit();
                }
            }
        }


        /// <summary>
        /// Reacts only to COLORTHEME events whose Changed flag is set. Any exception is caught and
        /// logged here, so it does not escape the event handler.
        /// </summary>
        static void SysVarChanged(object sender, Autodesk.AutoCAD.ApplicationServices.SystemVariableChangedEventArgs e)
        {
            try
            {
                if (e.Name == "COLORTHEME" && e.Changed)
                    FormUtility.SetTheme();
            }
            catch (System.Exception exx)
            {
                Program.LogEx(exx);
                Program.Log("PeltelinSignsInitialize - SysVarChanged: " + exx.Message);
            }

        }

        /// <summary>
        /// Reads COLORTHEME on every access and parses its string form as an int. The value 0 gives
        /// "ThemeDark.xaml"; any other number gives "ThemeLight.xaml".
        /// </summary>
        public static string theme
        {
            get
            {
                if (int.Parse(Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("COLORTHEME").ToString()) == 0)
                    return "ThemeDark.xaml";
                else
                    return "ThemeLight.xaml";
            }
        }
        /// <summary>
        /// Clears every merged dictionary before adding the theme file, so only one theme
        /// dictionary is merged at a time. This also removes any other dictionary merged into the
        /// control. The four setters differ only in their parameter type.
        /// </summary>
        public static void SetMainUCTheme (mainuserform uc)
        {
            uc.Resources.MergedDictionaries.Clear();
            uc.Resources.MergedDictionaries.Add(new ResourceDictionary() { Source = new Uri("pack://application:,,,/PavementMarkingTool.C3D;component/Forms/" + theme, UriKind.Absolute) });
        }
        public static void SetStripingUCTheme(StripingControl uc)
        {
            uc.Resources.MergedDictionaries.Clear();
            uc.Resources.MergedDictionaries.Add(new ResourceDictionary() { Source = new Uri("pack://application:,,,/PavementMarkingTool.C3D;component/Forms/" + theme, UriKind.Absolute) });
        }
        public static void SetSeparationUCTheme(SeparationControl uc)
        {
            uc.Resources.MergedDictionaries.Clear();
            uc.Resources.MergedDictionaries.Add(new ResourceDictionary() { Source = new Uri("pack://application:,,,/PavementMarkingTool.C3D;component/Forms/" + theme, UriKind.Absolute) });
        }
        public static void SetDivergeUCTheme(DivergeControl uc)
        {
            uc.Resources.MergedDictionaries.Clear();
            uc.Resources.MergedDictionaries.Add(new ResourceDictionary() { Source = new Uri("pack://application:,,,/PavementMarkingTool.C3D;component/Forms/" + theme, UriKind.Absolute) });
        }

        /// <summary>
        /// The null checks let this run before any control exists, for example from a reshow or
        /// theme change before the first build succeeds.
        /// </summary>
        public static void SetThemes()
        {
            if (mainUC != null) SetMainUCTheme(mainUC);
            if (stripingUC != null) SetStripingUCTheme(stripingUC);
            if (separationUC != null) SetSeparationUCTheme(separationUC);
            if (divergeUC != null) SetDivergeUCTheme(divergeUC);
        }

    }

}
