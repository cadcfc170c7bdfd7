/*
 * Creates and shows the dockable palette that hosts the WPF PlaceBlockGroupForm and applies a dark
 * or light resource dictionary based on AutoCAD's COLORTHEME. The palette, form and host sit in
 * static fields. That lets a later call without a pay item simply reshow the palette, and lets
 * FormUtility re-theme the form when the theme variable changes. The first call, or any call with
 * a pay item number, builds everything anew inside a document lock and transaction.
 */
using System;
using System.Windows;
using System.Windows.Forms.Integration;
using AcApp = Autodesk.AutoCAD.ApplicationServices.Application;
using AcWin = Autodesk.AutoCAD.Windows;
using WinForms = System.Windows.Forms;
using Common;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;

namespace PlaceBlockGroup.Forms
{
    public static class FormLoader
    {
        public static AcWin.PaletteSet paletteset = default(AcWin.PaletteSet);
        public static PlaceBlockGroupForm pbgForm;
        public static ElementHost mainHost;

        public static void MainUserForm(string payItemNumber=null)
        {
            if (payItemNumber == null && paletteset != null)
            {
                paletteset.Visible = true;

                SetThemes(pbgForm);
            }
            else
            {
                using (Active.Document.LockDocument())
                {
                    using (Transaction tr = Active.Database.TransactionManager.StartTransaction())
                    {
                        AppSettings settings = new AppSettings();

                        paletteset = new AcWin.PaletteSet(string.Format("PELTELIN  Traffic Design - {0}", settings.VersionName));
                        paletteset.Style = AcWin.PaletteSetStyles.ShowAutoHideButton | AcWin.PaletteSetStyles.ShowCloseButton | AcWin.PaletteSetStyles.ShowPropertiesMenu | AcWin.PaletteSetStyles.NameEditable;

                        // Removing the handler first keeps one SysVarChanged subscription, even
                        // though this branch runs for every new palette.
                        AcApp.SystemVariableChanged -= SysVarChanged;
                        AcApp.SystemVariableChanged += SysVarChanged;

                        pbgForm = new PlaceBlockGroupForm(payItemNumber);

                        // A null pid means the form found no pay item database. Clearing
                        // paletteset makes the next call try to build again instead of reshowing
                        // an empty palette.
                        if (pbgForm.pid == null)
                        {
                            paletteset = null;
                            settings = null;
                            return;
                        }

                        mainHost = new ElementHost();
                        mainHost.AutoSize = true;
                        mainHost.Dock = WinForms.DockStyle.Fill;
                        mainHost.Child = pbgForm;
                        paletteset.Add("PBG", mainHost);

                        paletteset.Visible = true;

                        SetThemes(pbgForm);

                        LogUtility.LogError("PELTELIN C3D Place Block Group LOADED");

                        tr.Commit();
                    }
                }
            }
        }

        private static void SysVarChanged(object sender, SystemVariableChangedEventArgs e)
        {
            try
            {
                if (e.Name == "COLORTHEME" && e.Changed)
                {
                    FormUtility.SetTheme();
                }
            }
            catch (System.Exception ex)
            {
                LogUtility.LogEx(ex);
                LogUtility.LogError("PeltelinSignsInitialize - SysVarChanged: " + ex.Message);
            }

        }

        public static string theme
        {
            get
            {
                // A COLORTHEME of 0 selects the dark dictionary and any other value selects light.
                // The value is parsed as an int, so a non-numeric value throws.
                return (int.Parse(AcApp.GetSystemVariable("COLORTHEME").ToString()) == 0) ? "ThemeDark.xaml" : "ThemeLight.xaml";
            }
        }

        public static void SetThemes(PlaceBlockGroupForm uc)
        {
            if (uc == null)
            {
                return;
            }

            uc.Resources.MergedDictionaries.Clear();
            uc.Resources.MergedDictionaries.Add(new ResourceDictionary() { Source = new Uri("pack://application:,,,/PlaceBlockGroupC3D;component/Forms/" + theme, UriKind.Absolute) });
        }
    }
}
