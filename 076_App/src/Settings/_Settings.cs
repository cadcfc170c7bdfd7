/*
 * Base class that reads and writes values in an XML settings document and applies them to
 * MicroStation's active text settings and to elements made from linked files. A value is addressed
 * by a group name plus a slash path. BuildXPath turns these into an XPath, and the typed Get and
 * Set overloads pass it to XmlHelper, swallowing every error so that a failed read returns the
 * default and a failed write changes nothing. The element methods find the linked file's group
 * through _Application.Settings, not through this instance. They apply level, color, weight, style
 * and text sizes, and fall back to by-level values where a setting says BYLEVEL or cannot be
 * applied. A subclass must set Doc and the XPATH fields before use.
 */
using System.Xml;
using System.Collections.Generic;
using Bentley.Interop.MicroStationDGN;
using BELTALOR.Helpers;
using _Application = App.Application;
using App.LinkedFiles;

namespace App.Settings {
    class _Settings {

        //variables...
        internal XmlDocument Doc = null;
        internal string DocPath = "";
        /// <summary>
        /// Used only by GetDefaultValue. If this is left empty, default lookups resolve to a path
        /// such as "/name" directly under the document.
        /// </summary>
        internal string XPATH_DEFAULTS = "";
        internal string XPATH_SETTINGS = "";
        internal string XPATH_TEMPLATES = "";

        /// <summary>
        /// Sets the text style through size only when size is above zero. The line-spacing setting
        /// is treated as a multiple of size and then scaled. For example, a spacing of 1.5 at size
        /// 0.1 gives 1.5 × 0.1 × 0.3048006406 ≈ 0.04572. If the named font is not found, the
        /// current font is kept.
        /// </summary>
        internal void SetExcelFileActiveSettings(LinkedFile linkedFile, double size, string fontName, bool isBold, bool isItalic) {

            string settings_group_name = _Application.Settings.GetSettingsGroupName(linkedFile);

            Font useFont = _Application.Dgn.GetFont(fontName);
            if (useFont != null) { AddInMain.ComApp.ActiveSettings.TextStyle.Font = useFont; }

            AddInMain.ComApp.ActiveSettings.TextStyle.IsBold = isBold;
            AddInMain.ComApp.ActiveSettings.TextStyle.IsItalic = isItalic;

            if (size > 0) {
                AddInMain.ComApp.ActiveSettings.TextStyle.Width = size;
                AddInMain.ComApp.ActiveSettings.TextStyle.Height = size;
                double LineSpacing = this.GetDouble(settings_group_name, "Excel/Text/LineSpacing", 0);

                if (LineSpacing > 0) {
                    LineSpacing = LineSpacing * size * 0.3048006406; //feet to meters conversion...
                    AddInMain.ComApp.ActiveSettings.TextStyle.NodeLineSpacing = LineSpacing;
                }
            }
        }

        /// <summary>
        /// The style is looked up by name in the active design file. Any exception from that lookup
        /// is swallowed, which leaves the active style unchanged.
        /// </summary>
        internal void SetExcelFileActiveSettings(LinkedFile linkedFile) {
            string settings_group_name = _Application.Settings.GetSettingsGroupName(linkedFile);
            string path = "Excel/Text/TextStyle";

            string textStyle = this.Get(settings_group_name, path).Trim();

            try {
                if (textStyle != "") { AddInMain.ComApp.ActiveSettings.TextStyle = AddInMain.ComApp.ActiveDesignFile.TextStyles[textStyle]; }
            }
            catch {
            }
        }

        /// <summary>
        /// Color is first reset to by-level and then overwritten only by a parsed number. A missing
        /// node returns "", which is not BYLEVEL, so int.Parse throws, the exception is caught, and
        /// the color stays by-level. A value of "3" gives color 3.
        /// </summary>
        internal void SetExcelFileElementSettings(TextNodeElement textNodeElement, LinkedFile linkedFile) {
            string settings_group_name;
            string path;

            settings_group_name = _Application.Settings.GetSettingsGroupName(linkedFile);
            path = "Excel/Text";

            //set level...
            try {
                Level level = _Application.Settings.GetLevel(linkedFile, path + "/Level");
                if (level != null) { textNodeElement.Level = level; }
            }
            catch { }

            //set color...
            try {
                textNodeElement.Color = AddInMain.ComApp.ByLevelColor();
                string sColor = this.Get(settings_group_name, path + "/Color").ToUpper();
                if (sColor != "BYLEVEL") { textNodeElement.Color = int.Parse(sColor); }
            }
            catch { }

        }

        /// <summary>
        /// Settings are read under "Excel/LineTypes/" followed by the border style, for example
        /// Excel/LineTypes/Thin/Weight. Level, color, weight and style each sit in their own try
        /// block, so a failure in one leaves the others applied.
        /// </summary>
        internal void SetExcelFileElementSettings(LineElement lineElement, LinkedFile linkedFile, string borderStyle) {
            string settings_group_name;
            string path;

            settings_group_name = _Application.Settings.GetSettingsGroupName(linkedFile);
            path = "Excel/LineTypes/" + borderStyle;

            //set level...
            try {
                Level level = _Application.Settings.GetLevel(linkedFile, path + "/Level");
                if (level != null) { lineElement.Level = level; }
            }
            catch { }

            //set color...
            try {
                lineElement.Color = AddInMain.ComApp.ByLevelColor();
                string sColor = this.Get(settings_group_name, path + "/Color").ToUpper();
                if (sColor != "BYLEVEL") { lineElement.Color = int.Parse(sColor); }
            }
            catch { }

            //set weight...
            try {
                // Weight follows the same pattern as color. It is set to by-level first, so a
                // blank or non-numeric value leaves it by-level.
                lineElement.LineWeight = AddInMain.ComApp.ByLevelLineWeight();
                string sWeight = this.Get(settings_group_name, path + "/Weight").ToUpper();
                if (sWeight != "BYLEVEL") { lineElement.LineWeight = int.Parse(sWeight); }
            }
            catch { }

            //set line style...
            try {
                lineElement.LineStyle = AddInMain.ComApp.ByLevelLineStyle();
                LineStyle style = _Application.Settings.GetStyle(linkedFile, path + "/Style");
                if (style != null) { lineElement.LineStyle = style; }
            }
            catch { }

        }

        /// <summary>
        /// The text style is applied first, and the font, height, width, spacing and length are
        /// then set on top of it. Each setting is applied only when it is non-empty or above zero,
        /// and a failure in one does not stop the others.
        /// </summary>
        internal void SetTextFileActiveSettings(LinkedFile linkedFile) {
            string settings_group_name = _Application.Settings.GetSettingsGroupName(linkedFile);

            //get current plot scale used to set the units of the element...
            double ps = _Application.Settings.GetPlotScale(linkedFile);
            ps = 0.08333; //always 8-1/3 feet = 1 inch = 0.08333

            //get the default settings...
            string textStyle = this.Get(settings_group_name, "Text/TextStyle").Trim();
            string font = this.Get(settings_group_name, "Text/Font").Trim();
            // Heights and widths from the settings are multiplied by ps. For example, a TextHeight
            // of 1.2 becomes 1.2 × 0.08333 ≈ 0.1.
            double textHeight = this.GetDouble(settings_group_name, "Text/TextHeight", 0) * ps;
            double textWidth = this.GetDouble(settings_group_name, "Text/TextWidth", 0) * ps;
            // Line spacing is a factor of the already-scaled height. A factor of 1.5 with a height
            // of 0.1 gives 0.15.
            double lineSpacing = this.GetDouble(settings_group_name, "Text/LineSpacing", 0) * textHeight;
            int lineLength = this.GetInt(settings_group_name, "Text/LineLength", 0);

            //set the active settings for this element...
            try { if (textStyle != "") { AddInMain.ComApp.ActiveSettings.TextStyle = AddInMain.ComApp.ActiveDesignFile.TextStyles[textStyle]; } }
            catch { }

            try { if (font != "") { AddInMain.ComApp.ActiveSettings.TextStyle.Font = AddInMain.ComApp.ActiveDesignFile.Fonts[font]; } }
            catch { }

            try { if (textHeight > 0) { AddInMain.ComApp.ActiveSettings.TextStyle.Height = textHeight; } }
            catch { }

            try { if (textWidth > 0) { AddInMain.ComApp.ActiveSettings.TextStyle.Width = textWidth; } }
            catch { }

            try { if (lineSpacing > 0) { AddInMain.ComApp.ActiveSettings.TextStyle.NodeLineSpacing = lineSpacing; } }
            catch { }

            try { if (lineLength > 0) { AddInMain.ComApp.ActiveSettings.TextStyle.NodeLineLength = lineLength; } }
            catch { }

        }

        /// <summary>
        /// The level is found by name in the active design file, and an empty name leaves it
        /// unchanged. Unlike the table methods, color is not reset to by-level first. A non-BYLEVEL
        /// value is read through GetInt, which returns -1 when the read throws.
        /// </summary>
        internal void SetTextFileElementSettings(ref TextNodeElement textNodeElem, LinkedFile linkedFile) {
            string settings_group_name = _Application.Settings.GetSettingsGroupName(linkedFile);

            //set the level for this element...
            try {
                string level = this.Get(settings_group_name, "Text/Level");
                if (level != "") { textNodeElem.Level = AddInMain.ComApp.ActiveDesignFile.Levels[level]; }
            }
            catch { }

            //set the color for this element...
            try {
                string sColor = this.Get(settings_group_name, "Text/Color");
                // The comparison is case-insensitive because of ToUpper, so "ByLevel" also selects
                // the by-level color.
                if (sColor.ToUpper() == "BYLEVEL") {
                    textNodeElem.Color = AddInMain.ComApp.ByLevelColor();
                }
                else {
                    textNodeElem.Color = this.GetInt(settings_group_name, "Text/Color", -1);
                }
            }
            catch { }

        }

        /// <summary>
        /// Has no body, so calling it changes nothing.
        /// </summary>
        internal void SetWordFileActiveSettings(LinkedFile linkedFile) {
        }

        /// <summary>
        /// Uses the same level, color, weight and style pattern as the table line method, with the
        /// settings read under Word/PageBoundary.
        /// </summary>
        internal void SetWordFileElementSettings(ShapeElement shapeElement, LinkedFile linkedFile) {
            string settings_group_name;
            string path;

            settings_group_name = _Application.Settings.GetSettingsGroupName(linkedFile);

            path = "Word/PageBoundary";

            //set level...
            try {
                Level level = _Application.Settings.GetLevel(linkedFile, path + "/Level");
                if (level != null) { shapeElement.Level = level; }
            }
            catch { }

            //set color...
            try {
                shapeElement.Color = AddInMain.ComApp.ByLevelColor();
                string sColor = this.Get(settings_group_name, path + "/Color").ToUpper();
                if (sColor != "BYLEVEL") { shapeElement.Color = int.Parse(sColor); }
            }
            catch { }

            //set weight...
            try {
                shapeElement.LineWeight = AddInMain.ComApp.ByLevelLineWeight();
                string sWeight = this.Get(settings_group_name, path + "/Weight").ToUpper();
                if (sWeight != "BYLEVEL") { shapeElement.LineWeight = int.Parse(sWeight); }
            }
            catch { }

            //set line style...
            try {
                shapeElement.LineStyle = AddInMain.ComApp.ByLevelLineStyle();
                LineStyle style = _Application.Settings.GetStyle(linkedFile, path + "/Style");
                if (style != null) { shapeElement.LineStyle = style; }
            }
            catch { }

        }

        /// <summary>
        /// Uses the same level and color rules as SetTextFileElementSettings, with the settings
        /// read under Word/Text.
        /// </summary>
        internal void SetWordFileElementSettings(TextElement textElem, LinkedFile linkedFile) {
            string settings_group_name = _Application.Settings.GetSettingsGroupName(linkedFile);

            //set the level for this element...
            try {
                string level = this.Get(settings_group_name, "Word/Text/Level");
                if (level != "") { textElem.Level = AddInMain.ComApp.ActiveDesignFile.Levels[level]; }
            }
            catch { }

            //set the color for this element...
            try {
                string sColor = this.Get(settings_group_name, "Word/Text/Color");
                if (sColor.ToUpper() == "BYLEVEL") {
                    textElem.Color = AddInMain.ComApp.ByLevelColor();
                }
                else {
                    textElem.Color = this.GetInt(settings_group_name, "Word/Text/Color", -1);
                }
            }
            catch { }

        }

        string BuildXPath(string groupName, string settingPath) {

            string xpath = this.XPATH_SETTINGS + "/";

            if (groupName != "") {
                xpath += "Group[@name=" + XmlHelper.CleanXpath(groupName) + "]/";
            }

            xpath += settingPath;

            return xpath;
        }

        /// <summary>
        /// Returns "" when the lookup throws, so a caller cannot tell a missing default from an
        /// empty one.
        /// </summary>
        internal string GetDefaultValue(string defaultName) {
            string value = "";
            try {
                string path = this.XPATH_DEFAULTS + "/" + defaultName;
                XmlHelper.GetNodeValue(this.Doc, path, ref value);
            }
            catch {
            }

            return value;
        }

        /// <summary>
        /// Reads the named attribute of the node under XPATH_DEFAULTS instead of the node's own
        /// value. It also returns "" on any error.
        /// </summary>
        internal string GetDefaultValue(string nodePath, string attributeName) {
            string value = "";
            try {
                string path = this.XPATH_DEFAULTS + "/" + nodePath;
                XmlHelper.GetNodeValue(this.Doc, path, attributeName, ref value);
            }
            catch {
            }

            return value;
        }


        /// <summary>
        /// There is no null check on Doc here, unlike in GetSettingsGroupNodes, so a null document
        /// throws NullReferenceException to the caller.
        /// </summary>
        internal XmlNodeList GetTemplateGroupNodes() {
            string xpath = this.XPATH_TEMPLATES + "/Group";

            return this.Doc.SelectNodes(xpath);
        }
        internal XmlNode GetTemplateGroupNode(string groupName) {
            string xpath = this.XPATH_TEMPLATES + "/Group[@name=" + XmlHelper.CleanXpath(groupName) + "]";
            return this.Doc.SelectSingleNode(xpath);
        }

        internal string GetTemplateGroupName(XmlNode groupNode) {
            return XmlHelper.GetAttributeValue(groupNode, "name");
        }
        internal string GetTemplateGroupFolder(XmlNode groupNode) {
            return XmlHelper.GetAttributeValue(groupNode, "folder");
        }

        internal string GetTemplateName(XmlNode templateNode) {
            return XmlHelper.GetAttributeValue(templateNode, "name");
        }

        internal string GetTemplateDescription(XmlNode templateNode) {
            return XmlHelper.GetAttributeValue(templateNode, "desc");
        }

        internal string GetSettingsGroupName(XmlNode settingsGroupNode) {
            return XmlHelper.GetAttributeValue(settingsGroupNode, "name");
        }

        /// <summary>
        /// Returns null when Doc is null, so callers have to check for null before iterating.
        /// </summary>
        internal XmlNodeList GetSettingsGroupNodes() {
            if (this.Doc == null) { return null; } //invalid document!
            string xpath = this.XPATH_SETTINGS + "/Group";

            return this.Doc.SelectNodes(xpath);
        }
        internal XmlNode GetSettingsGroupNode(string groupName) {

            string xpath = this.XPATH_SETTINGS + "/Group[@name=" + XmlHelper.CleanXpath(groupName) + "]";
            return this.Doc.SelectSingleNode(xpath);
        }

        /// <summary>
        /// Pairs paths with values by index. If settingValues is shorter, the index error is caught
        /// by this method's own catch, which ends the loop. Values already written stay in place:
        /// with three paths and two values, the first two are set and the third is not.
        /// </summary>
        internal void Set(string groupName, List<string> settingPaths, List<string> settingValues) {
            try {
                for (int i = 0; i < settingPaths.Count; i++) {
                    this.Set(groupName, settingPaths[i], settingValues[i]);
                }
            }
            catch {
            }
        }
        /// <summary>
        /// Every Set overload swallows all exceptions. A write that fails, for example because Doc
        /// is null, leaves no trace and does not notify the caller.
        /// </summary>
        internal void Set(string groupName, string settingPath, string settingValue) {
            try {
                string xpath = BuildXPath(groupName, settingPath);
                XmlHelper.SetNodeValue(this.Doc, xpath, settingValue);
            }
            catch {
            }
        }
        internal void Set(string groupName, string settingPath, bool settingValue) {
            try {
                string xpath = BuildXPath(groupName, settingPath);
                XmlHelper.SetNodeValue(this.Doc, xpath, settingValue);
            }
            catch {
            }
        }
        internal void Set(string groupName, string settingPath, int settingValue) {
            try {
                string xpath = BuildXPath(groupName, settingPath);
                XmlHelper.SetNodeValue(this.Doc, xpath, settingValue);
            }
            catch {
            }
        }
        internal void Set(string groupName, string settingPath, double settingValue) {
            try {
                string  xpath = BuildXPath(groupName, settingPath);
                XmlHelper.SetNodeValue(this.Doc, xpath, settingValue);
            }
            catch {
            }
        }

        /// <summary>
        /// Returns "" when the node cannot be read. Callers such as the color methods treat that ""
        /// as a value that is not BYLEVEL.
        /// </summary>
        internal string Get(string groupName, string settingPath) {
            string value = "";

            try {
                string xpath = BuildXPath(groupName, settingPath);
                XmlHelper.GetNodeValue(this.Doc, xpath, ref value);
            }
            catch {
            }

            return value;
        }
        /// <summary>
        /// The typed getters start from defaultValue, so the default is returned whenever the read
        /// throws. How a missing node is handled without throwing is left to XmlHelper.
        /// </summary>
        internal bool GetBool(string groupName, string settingPath, bool defaultValue) {
            bool value = defaultValue;

            try {
                string xpath = BuildXPath(groupName, settingPath);
                XmlHelper.GetNodeValue(this.Doc, xpath, ref value);
            }
            catch {
            }

            return value;
        }
        internal int GetInt(string groupName, string settingPath, int defaultValue) {
            int value = defaultValue;

            try {
                string xpath = BuildXPath(groupName, settingPath);
                XmlHelper.GetNodeValue(this.Doc, xpath, ref value);
            }
            catch {
            }

            return value;
        }
        internal double GetDouble(string groupName, string settingPath, double defaultValue) {
            double value = defaultValue;

            try {
                string xpath = BuildXPath(groupName, settingPath);
                XmlHelper.GetNodeValue(this.Doc, xpath, ref value);
            }
            catch {
            }

            return value;
        }


    }
}
