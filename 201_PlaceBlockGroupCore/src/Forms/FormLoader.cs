/*
 * Builds and shows the AutoCAD palette that hosts the WPF PlaceBlockGroupForm, and keeps its theme
 * in step with COLORTHEME. The palette, form and host are held in static fields, so only one of
 * each exists at a time. FormUtility.SetTheme reads pbgForm from here. A call with no pay items
 * reuses an existing palette, while a call with pay items rebuilds it.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Forms.Integration;
using Autodesk.AutoCAD.Windows;
using static Common.LogUtility;
using static PlaceBlockGroupCore.Forms.FormUtility;

namespace PlaceBlockGroupCore.Forms
{
    public static class FormLoader
    {
        /// <summary>
        /// These hold the current instances; each rebuild replaces them.
        /// </summary>
        public static PaletteSet paletteset;
        public static PlaceBlockGroupForm pbgForm;
        public static ElementHost mainHost;

        public static void MainUserFormRecover()
        {
            // The size and position reset for recovery only takes effect when a new palette is
            // built, because an existing palette is simply shown again.
            MainUserForm(isRecover: true);
        }

        public static void MainUserForm(List<MiniPayItem> payitems = null, bool isRecover = false)
        {
            //don't really want to reset the form especially when we are adding payitems to it.
            if (payitems == null || payitems.Count == 0)
            {
                // Only with no pay items and an existing palette is the old one reused; a
                // non-empty list always forces a rebuild.
                if (paletteset != null)
                {
                    paletteset.Visible = true;
                    SetThemes(pbgForm);
                    return;
                }
            }

            using (Active.Document.LockDocument())
            using (var trans = Active.Database.TransactionManager.StartTransaction())
            {
                var settings = new AppSettings();
                // Create the PaletteSet object and initialize it.  
                var title = $" Place Block Group - {settings.VersionName}";
                if (paletteset != null)
                {
                    // The old palette is hidden and disposed before the new one replaces it.
                    paletteset.Visible = false;
                    paletteset.Dispose();
                }
                // The same Guid is used on every build, so AutoCAD treats each rebuild as the same
                // palette set.
                paletteset = new PaletteSet(title, new Guid("FFA8B071-1DCA-4F84-8E6B-8F70FB4188A8"));

                paletteset.Style = PaletteSetStyles.ShowPropertiesMenu | PaletteSetStyles.ShowAutoHideButton | PaletteSetStyles.ShowCloseButton | PaletteSetStyles.NameEditable;

                // Removing the handler before adding it keeps a single subscription however many
                // times the palette is rebuilt.
                Autodesk.AutoCAD.ApplicationServices.Core.Application.SystemVariableChanged -= SysVarChanged;
                Autodesk.AutoCAD.ApplicationServices.Core.Application.SystemVariableChanged += SysVarChanged;

                pbgForm = new PlaceBlockGroupForm(payitems);

                pbgForm.Height = 500;
                pbgForm.Width = 500;

                var pid = pbgForm.pid;

                // A null pid stops the build before anything is shown and clears paletteset, so
                // the next call builds again from scratch.
                if (pid == null)
                {
                    paletteset = null;
                    settings = null;
                    return;
                }

                // Create the host to use the user control the gets added to the form.
                mainHost = new ElementHost
                {
                    AutoSize = true,
                    Dock = System.Windows.Forms.DockStyle.Fill
                };

                mainHost.Child = pbgForm;

                paletteset.Add("PBG", mainHost);

                paletteset.Visible = true;
                if (isRecover)
                {
                    // In recovery the palette is given a fixed size of 400 by 800 and placed at
                    // 200, 200.
                    paletteset.Size = new System.Drawing.Size(400, 800);
                    paletteset.Location = new System.Drawing.Point(200, 200);
                }
                SetThemes(pbgForm);

                LogError("PELTELIN C3D Place Block Group Core LOADED");

                trans.Commit();
            }
        }

        private static void SysVarChanged(object sender, Autodesk.AutoCAD.ApplicationServices.SystemVariableChangedEventArgs e)
        {
            try
            {
                // Only a real change to COLORTHEME triggers a theme update; other system variables
                // are ignored.
                if (e.Name == "COLORTHEME" && e.Changed)
                    SetTheme();
            }
            catch (System.Exception ex)
            {
                LogEx(ex);
                LogError("PeltelinSignsInitialize - SysVarChanged: " + ex.Message);
            }
        }

        /// <summary>
        /// A COLORTHEME of 0 selects the dark dictionary and any other value selects the light one.
        /// </summary>
        public static string theme => int.Parse(Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("COLORTHEME").ToString()) == 0 ? "ThemeDark.xaml" : "ThemeLight.xaml";

        public static void SetThemes(PlaceBlockGroupForm uc)
        {
            if (uc == null) return;

            // Clearing first ensures that only one theme dictionary is merged at a time.
            uc.Resources.MergedDictionaries.Clear();
            uc.Resources.MergedDictionaries.Add(new ResourceDictionary { Source = new Uri("pack://application:,,,/PlaceBlockGroupCore;component/Forms/" + theme, UriKind.Absolute) });
        }
    }
}
