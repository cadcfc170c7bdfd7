/*
 * Routes each settings request for a linked file to one of the level objects it holds, and merges
 * global default values so that Site wins over PELTELIN. Every dispatch goes through
 * Application.Settings rather than this, so it reaches these fields only when this instance is the
 * one stored there. Project-level data enters only through LoadProjectSettings, and Reload
 * rebuilds the other three levels. The typed getters parse strings and fall back to a caller
 * default or a fixed value on empty, unparseable or throwing input.
 */
using System.IO;
using Bentley.Interop.MicroStationDGN;
using Bentley.MicroStation;
using Bentley.MicroStation.Elements;
using Bentley.MicroStation.InteropServices;

namespace App
{
    /// <summary>
    /// Holds the four setting levels and sends each call to one of them, chosen by the record's
    /// SettingsLevel. The matching is case-sensitive on "PELTELIN", "Site" and "Project"; any other
    /// value, or "User", makes the Set methods do nothing and the getters return their defaults.
    /// </summary>
    class ApplicationSettings
    {
        /// <summary>
        /// Reload replaces these objects rather than editing them, so a reference taken elsewhere
        /// keeps pointing at the old instance.
        /// </summary>
        internal Settings.PeltelinSettings Peltelin = null;
        internal Settings.SiteSettings Site = null;
        /// <summary>
        /// Only the constructor creates Project; LoadProjectSettings loads into this same object.
        /// </summary>
        internal Settings.ProjectSettings Project = null;
        internal Settings.UserSettings User = null;

        internal ApplicationSettings()
        {
            this.Peltelin = new Settings.PeltelinSettings();
            this.Site = new Settings.SiteSettings();
            this.Project = new Settings.ProjectSettings();
            this.User = new Settings.UserSettings();
        }

        /// <summary>
        /// Rebuilds the PELTELIN, Site and User levels from scratch; Project is not touched and
        /// keeps whatever LoadProjectSettings last loaded into it.
        /// </summary>
        internal void Reload()
        {
            this.Peltelin = new Settings.PeltelinSettings();
            this.Site = new Settings.SiteSettings();
            this.User = new Settings.UserSettings();
        }

        /// <summary>
        /// For a Project-level record, treats SettingsGroupName as the path of a project settings
        /// file, resolves it to an absolute path and loads it into Project. Other levels and a
        /// missing file return without loading, and any exception is swallowed, so the caller gets
        /// no sign of failure.
        /// </summary>
        internal void LoadProjectSettings(LinkedFiles.LinkedFile linkedFile)
        {
            try
            {
                if (linkedFile.SettingsLevel != "Project")
                {
                    return;
                }

                string s = linkedFile.SettingsGroupName;
                string path = Application.GetAbsolutePath(s);

                if (!File.Exists(path))
                {
                    return;
                }

                this.Project.LoadProjectSettings(path);
            }
            catch
            {
                // Do nothing.
            }
        }

        /// <summary>
        /// Passes the caller's text size, font name and bold and italic flags through unchanged to
        /// the chosen level.
        /// </summary>
        internal void SetExcelFileActiveSettings(LinkedFiles.LinkedFile linkedFile, double size, string font, bool isBold, bool isItalic)
        {
            switch (linkedFile.SettingsLevel)
            {
                case "PELTELIN":
                    Application.Settings.Peltelin.SetExcelFileActiveSettings(linkedFile, size, font, isBold, isItalic);
                    break;
                case "Site":
                    Application.Settings.Site.SetExcelFileActiveSettings(linkedFile, size, font, isBold, isItalic);
                    break;
                case "Project":
                    Application.Settings.Project.SetExcelFileActiveSettings(linkedFile, size, font, isBold, isItalic);
                    break;
            }
        }

        internal void SetExcelFileActiveSettings(LinkedFiles.LinkedFile linkedFile)
        {
            switch (linkedFile.SettingsLevel)
            {
                case "PELTELIN":
                    Application.Settings.Peltelin.SetExcelFileActiveSettings(linkedFile);
                    break;
                case "Site":
                    Application.Settings.Site.SetExcelFileActiveSettings(linkedFile);
                    break;
                case "Project":
                    Application.Settings.Project.SetExcelFileActiveSettings(linkedFile);
                    break;
            }
        }

        internal void SetExcelFileElementSettings(TextNodeElement textNodeElement, LinkedFiles.LinkedFile linkedFile)
        {
            switch (linkedFile.SettingsLevel)
            {
                case "PELTELIN":
                    Application.Settings.Peltelin.SetExcelFileElementSettings(textNodeElement, linkedFile);
                    break;
                case "Site":
                    Application.Settings.Site.SetExcelFileElementSettings(textNodeElement, linkedFile);
                    break;
                case "Project":
                    Application.Settings.Project.SetExcelFileElementSettings(textNodeElement, linkedFile);
                    break;
            }
        }

        /// <summary>
        /// borderStyle is forwarded as is; this method does not read it.
        /// </summary>
        internal void SetExcelFileElementSettings(LineElement lineElement, LinkedFiles.LinkedFile linkedFile, string borderStyle)
        {
            switch (linkedFile.SettingsLevel)
            {
                case "PELTELIN":
                    Application.Settings.Peltelin.SetExcelFileElementSettings(lineElement, linkedFile, borderStyle);
                    break;
                case "Site":
                    Application.Settings.Site.SetExcelFileElementSettings(lineElement, linkedFile, borderStyle);
                    break;
                case "Project":
                    Application.Settings.Project.SetExcelFileElementSettings(lineElement, linkedFile, borderStyle);
                    break;
            }
        }

        internal void SetTextFileActiveSettings(LinkedFiles.LinkedFile linkedFile)
        {
            switch (linkedFile.SettingsLevel)
            {
                case "PELTELIN":
                    Application.Settings.Peltelin.SetTextFileActiveSettings(linkedFile);
                    break;
                case "Site":
                    Application.Settings.Site.SetTextFileActiveSettings(linkedFile);
                    break;
                case "Project":
                    Application.Settings.Project.SetTextFileActiveSettings(linkedFile);
                    break;
            }
        }

        internal void SetTextFileElementSettings(TextNodeElement textNodeElem, LinkedFiles.LinkedFile linkedFile)
        {
            switch (linkedFile.SettingsLevel)
            {
                case "PELTELIN":
                    // The ref lets the level method replace textNodeElem, but only this method's
                    // local reference would change, because this method's own parameter is passed
                    // by value.
                    Application.Settings.Peltelin.SetTextFileElementSettings(ref textNodeElem, linkedFile);
                    break;
                case "Site":
                    Application.Settings.Site.SetTextFileElementSettings(ref textNodeElem, linkedFile);
                    break;
                case "Project":
                    Application.Settings.Project.SetTextFileElementSettings(ref textNodeElem, linkedFile);
                    break;
            }
        }

        internal void SetWordFileActiveSettings(LinkedFiles.LinkedFile linkedFile)
        {
            switch (linkedFile.SettingsLevel)
            {
                case "PELTELIN":
                    Application.Settings.Peltelin.SetWordFileActiveSettings(linkedFile);
                    break;
                case "Site":
                    Application.Settings.Site.SetWordFileActiveSettings(linkedFile);
                    break;
                case "Project":
                    Application.Settings.Project.SetWordFileActiveSettings(linkedFile);
                    break;
            }
        }

        /// <summary>
        /// The shape and text overloads pick the level method by element type and dispatch on
        /// SettingsLevel in the same way.
        /// </summary>
        internal void SetWordFileElementSettings(ShapeElement shapeElement, LinkedFiles.LinkedFile linkedFile)
        {
            switch (linkedFile.SettingsLevel)
            {
                case "PELTELIN":
                    Application.Settings.Peltelin.SetWordFileElementSettings(shapeElement, linkedFile);
                    break;
                case "Site":
                    Application.Settings.Site.SetWordFileElementSettings(shapeElement, linkedFile);
                    break;
                case "Project":
                    Application.Settings.Project.SetWordFileElementSettings(shapeElement, linkedFile);
                    break;
            }
        }

        internal void SetWordFileElementSettings(TextElement textElement, LinkedFiles.LinkedFile linkedFile)
        {
            switch (linkedFile.SettingsLevel)
            {
                case "PELTELIN":
                    Application.Settings.Peltelin.SetWordFileElementSettings(textElement, linkedFile);
                    break;
                case "Site":
                    Application.Settings.Site.SetWordFileElementSettings(textElement, linkedFile);
                    break;
                case "Project":
                    Application.Settings.Project.SetWordFileElementSettings(textElement, linkedFile);
                    break;
            }
        }

        /// <summary>
        /// Returns the record's group name for PELTELIN and Site only. Project and every other
        /// level get "", so the Project branches of Get, GetDouble and GetInt always receive an
        /// empty group name.
        /// </summary>
        internal string GetSettingsGroupName(LinkedFiles.LinkedFile linkedFile)
        {
            switch (linkedFile.SettingsLevel)
            {
                case "PELTELIN":
                    return linkedFile.SettingsGroupName;
                case "Site":
                    return linkedFile.SettingsGroupName;
                default:
                    return "";
            }
        }

        /// <summary>
        /// Resolves the line limit in three steps: the record's TextMaxLines, then the
        /// "Text/MaxLines" default, then 50. For example, "12" gives 12; "" or "abc" falls to the
        /// default, where "40" gives 40; a default that is empty, unparseable, zero or negative
        /// gives 50.
        /// </summary>
        internal int GetTextMaxLines(LinkedFiles.LinkedFile linkedFile)
        {
            int length = 0;

            try
            {
                // A null TextMaxLines makes Trim throw, and the catch turns that into 0, the same
                // as an empty value.
                if (linkedFile.TextMaxLines.Trim() != "")
                {
                    length = int.Parse(linkedFile.TextMaxLines);
                }
            }
            catch
            {
                length = 0;
            }

            try
            {
                // Zero or a negative record value counts as unset, so "-3" also falls through to
                // the default.
                if (length <= 0)
                {
                    length = int.Parse(App.Application.Settings.GetDefaultValue("Text/MaxLines"));
                }
            }
            catch
            {
                length = 50;
            }

            // Catches a default that parsed but is not positive, such as "0"; after this the
            // result is always at least 1.
            if (length <= 0)
            {
                length = 50;
            }

            return length;
        }

        /// <summary>
        /// Uses the drawing's plot scale only when the record's PlotScale flag is set and that
        /// scale is at least 1; otherwise, or if reading it throws, the result is 0.0833. With the
        /// flag set, a scale of 48 gives 48 and a scale of 0.5 gives 0.0833.
        /// </summary>
        internal double GetPlotScale(LinkedFiles.LinkedFile linkedFile)
        {
            double plotscale = 0.0833;

            try
            {
                if (linkedFile.PlotScale)
                {
                    if (App.Application.Dgn.PlotScale >= 1)
                    {
                        plotscale = App.Application.Dgn.PlotScale;
                    }
                }
            }
            catch
            {
                // Do nothing.
            }

            return plotscale;
        }

        /// <summary>
        /// Site defaults override the PELTELIN ones; a value is taken from PELTELIN only when Site
        /// returns exactly "" (a whitespace value from Site still wins).
        /// </summary>
        internal string GetDefaultValue(string defaultName)
        {
            string value = "";

            value = Application.Settings.Site.GetDefaultValue(defaultName);
            if (value == "")
            {
                value = Application.Settings.Peltelin.GetDefaultValue(defaultName);
            }

            return value;
        }

        /// <summary>
        /// Attribute form of the lookup above, with the same precedence: Site first, and PELTELIN
        /// only when Site gives exactly "".
        /// </summary>
        internal string GetDefaultValue(string nodePath, string attributeName)
        {
            string value = "";

            value = Application.Settings.Site.GetDefaultValue(nodePath, attributeName);
            if (value == "")
            {
                value = Application.Settings.Peltelin.GetDefaultValue(nodePath, attributeName);
            }

            return value;
        }

        /// <summary>
        /// Parses the merged default with bool.Parse, which takes "true" or "false" in any case.
        /// "yes", "1" or other text gives false, as does an empty or whitespace value.
        /// </summary>
        internal bool GetDefaultValueAsBool(string defaultName)
        {
            bool value = false;

            string s = Application.Settings.Site.GetDefaultValue(defaultName);
            if (s == "")
            {
                s = Application.Settings.Peltelin.GetDefaultValue(defaultName);
            }
            if (s.Trim() != "")
            {
                try
                {
                    value = bool.Parse(s);
                }
                catch
                {
                    value = false;
                }
            }

            return value;
        }

        /// <summary>
        /// Uses the same merge and parses with double.Parse under the current culture, so the
        /// decimal separator in the setting must match it. Where '.' is the separator, "2.5" gives
        /// 2.5; empty, whitespace or unparseable text gives 0.
        /// </summary>
        internal double GetDefaultValueAsDouble(string nodePath, string attributeName)
        {
            double value = 0;

            string s = Application.Settings.Site.GetDefaultValue(nodePath, attributeName);
            if (s == "")
            {
                s = Application.Settings.Peltelin.GetDefaultValue(nodePath, attributeName);
            }
            if (s.Trim() != "")
            {
                try
                {
                    value = double.Parse(s);
                }
                catch
                {
                    value = 0;
                }
            }

            return value;
        }

        /// <summary>
        /// Overwrites four flags of the record with user-level values read from the empty group,
        /// whatever its SettingsLevel; PlotScale passes true where the other three pass false.
        /// </summary>
        internal void SetUserDefaults(LinkedFiles.LinkedFile linkedFile)
        {
            linkedFile.PlotScale = Application.Settings.User.GetBool("", "General/UseDrawingScale", true);
            linkedFile.Locked = Application.Settings.User.GetBool("", "General/LockGraphics", false);
            linkedFile.Update = Application.Settings.User.GetBool("", "General/UpdateGraphics", false);
            linkedFile.TablePrintArea = Application.Settings.User.GetBool("", "General/UsePrintArea", false);
        }

        /// <summary>
        /// Reads a raw setting string from the record's level; an unmatched level, or any exception
        /// from the group lookup or the level object, gives "".
        /// </summary>
        internal string Get(LinkedFiles.LinkedFile linkedFile, string settingPath)
        {
            string value = "";

            try
            {
                string settingsGroupName = Application.Settings.GetSettingsGroupName(linkedFile);
                switch (linkedFile.SettingsLevel)
                {
                    case "PELTELIN":
                        value = Application.Settings.Peltelin.Get(settingsGroupName, settingPath);
                        break;
                    case "Site":
                        value = Application.Settings.Site.Get(settingsGroupName, settingPath);
                        break;
                    case "Project":
                        value = Application.Settings.Project.Get(settingsGroupName, settingPath);
                        break;
                }
            }
            catch
            {
                // Do Nothing.
            }

            return value;
        }

        /// <summary>
        /// Typed form of Get in which the level object parses the value; defaultValue comes back
        /// unchanged for an unmatched level or when anything throws.
        /// </summary>
        internal double GetDouble(LinkedFiles.LinkedFile linkedFile, string settingPath, double defaultValue)
        {
            double value = defaultValue;

            try
            {
                string settingsGroupName = Application.Settings.GetSettingsGroupName(linkedFile);
                switch (linkedFile.SettingsLevel)
                {
                    case "PELTELIN":
                        value = Application.Settings.Peltelin.GetDouble(settingsGroupName, settingPath, defaultValue);
                        break;
                    case "Site":
                        value = Application.Settings.Site.GetDouble(settingsGroupName, settingPath, defaultValue);
                        break;
                    case "Project":
                        value = Application.Settings.Project.GetDouble(settingsGroupName, settingPath, defaultValue);
                        break;
                }
            }
            catch
            {
                // Do Nothing.
            }

            return value;
        }

        /// <summary>
        /// Looks up a level in the active design file by the name stored under settingPath, so an
        /// unmatched settings level asks for the name "". Any exception is caught and null is
        /// returned, so callers must handle null.
        /// </summary>
        internal Level GetLevel(LinkedFiles.LinkedFile linkedFile, string settingPath)
        {
            Level value = null;

            try
            {
                string s = this.Get(linkedFile, settingPath);
                value = AddInMain.ComApp.ActiveDesignFile.Levels[s];
            }
            catch
            {
                // Do Nothing.
            }

            return value;
        }

        /// <summary>
        /// Same name lookup, but among the line styles of the active design file, and null on any
        /// exception.
        /// </summary>
        internal LineStyle GetStyle(LinkedFiles.LinkedFile linkedFile, string settingPath)
        {
            LineStyle value = null;

            try
            {
                string s = this.Get(linkedFile, settingPath);
                value = AddInMain.ComApp.ActiveDesignFile.LineStyles[s];
            }
            catch
            {
                // Do Nothing.
            }

            return value;
        }

        /// <summary>
        /// Integer counterpart of GetDouble, with the same fallback to defaultValue.
        /// </summary>
        internal int GetInt(LinkedFiles.LinkedFile linkedFile, string settingPath, int defaultValue)
        {
            int value = defaultValue;

            try
            {
                string settingsGroupName = Application.Settings.GetSettingsGroupName(linkedFile);
                switch (linkedFile.SettingsLevel)
                {
                    case "PELTELIN":
                        value = Application.Settings.Peltelin.GetInt(settingsGroupName, settingPath, defaultValue);
                        break;
                    case "Site":
                        value = Application.Settings.Site.GetInt(settingsGroupName, settingPath, defaultValue);
                        break;
                    case "Project":
                        value = Application.Settings.Project.GetInt(settingsGroupName, settingPath, defaultValue);
                        break;
                }
            }
            catch
            {
                // Do Nothing.
            }

            return value;
        }
    }
}
