/*
 * Keeps the user's settings in an XML document that starts from an embedded template and is stored
 * as UserSettings.xml under the application's temp folder. The constructor builds the template
 * with its defaults and then calls LoadUserSettings. That method reads any saved file, takes out
 * the four General flags and two five-entry MRU lists, rebuilds a fresh template, and writes those
 * values back into it. As a result, only those values carry over from a saved file. A load failure
 * restores the template document, and SaveUserSettings writes whatever document is current.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using Bentley.Interop.MicroStationDGN;
using BELTALOR.Helpers;
using App.LinkedFiles;

namespace App.Settings {
    class UserSettings : _Settings {
        const string XML_TEMPLATE = @"App.Templates.UserSettings.xml";
        /// <summary>
        /// XPATH_SETTINGS must be set before NewDocument runs, because SetDefaults goes through
        /// BuildXPath, which starts every path with it.
        /// </summary>
        internal UserSettings() {
            this.XPATH_SETTINGS = @"/LinkedDataManager/UserSettings";
            this.XPATH_TEMPLATES = "";
            this.DocPath = Application.GetTempFolderPath() + @"UserSettings.xml";

            this.NewDocument();
            this.LoadUserSettings();
        }

        /// <summary>
        /// If the embedded template cannot be read or parsed, the exception is shown and Doc is
        /// left null. GetSettingsGroupNodes checks for that null, and the Get and Set helpers
        /// swallow the errors it causes.
        /// </summary>
        internal void NewDocument() {
            try {
                //create a document using a default xml document
                string xml = BELTALOR.Helpers.AssemblyHelper.GetEmbeddedResource(XML_TEMPLATE);
                this.Doc = new XmlDocument();
                this.Doc.LoadXml(xml);

                //get the default configuration settings
                this.SetDefaults();
            }
            catch(Exception ex) {
                Application.ShowException(ex);
                this.Doc = null;
            }
        }

        /// <summary>
        /// With an empty group name, each value lands directly under the settings root, for example
        /// /LinkedDataManager/UserSettings/General/UpdateGraphics.
        /// </summary>
        void SetDefaults() {
            base.Set(@"", "General/UseDrawingScale", false);
            base.Set(@"", "General/UpdateGraphics", true);
            base.Set(@"", "General/LockGraphics", false);
            base.Set(@"", "General/UsePrintArea", false);
        }

        internal void LoadUserSettings() {
            // The template document is captured before the try block so that the catch block can
            // put it back.
            XmlDocument doc = this.Doc;
            try {
                
                //no user settings found, keep and use the templated settings.
                if (System.IO.File.Exists(this.DocPath) == false) { return; }

                //load the users settings...
                this.Doc = new XmlDocument();
                // A file that is missing its root settings node, or that is not well-formed XML,
                // throws here or in ValidateSettingsDocument, and the template is kept.
                this.Doc.Load(this.DocPath);

                this.ValidateSettingsDocument();

                //save these settings
                string use_drawing_scale = this.Get("" ,"General/UseDrawingScale");
                string update_graphics = this.Get("" ,"General/UpdateGraphics");
                string lock_graphics = this.Get("", "General/LockGraphics");
                string use_print_area= this.Get("", "General/UsePrintArea");

                List<string> quantity_reports_forms_mrus = this.GetMRUs("QuantityReportsForm/MRU");
                List<string> link_info_form_mrus = this.GetMRUs("LinkInfoForm/MRU");

                //start with a brand new document
                this.NewDocument();

                //restore these settings
                this.Set("","General/UseDrawingScale",use_drawing_scale);
                this.Set("","General/UpdateGraphics",update_graphics);
                this.Set("", "General/LockGraphics", lock_graphics);
                this.Set("", "General/UsePrintArea", use_print_area);

                this.SetMRUs("QuantityReportsForm/MRU", quantity_reports_forms_mrus);
                this.SetMRUs("LinkInfoForm/MRU", link_info_form_mrus);

            }
            catch {
                this.Doc = doc; //restore to original (template) document
            }
        }

        /// <summary>
        /// Throwing is how a document without the settings root is rejected. LoadUserSettings
        /// relies on this to fall back to the template.
        /// </summary>
        void ValidateSettingsDocument() {
            XmlNode node = this.Doc.SelectSingleNode(XPATH_SETTINGS);
            if (node == null) { throw new Exception(@"Invalid user settings document"); }
        }

        internal void SaveUserSettings() {
            //make sure the settings directory exists...
            System.IO.FileInfo info = new System.IO.FileInfo(this.DocPath);
            // Creating a directory that already exists does nothing, so this call is harmless on
            // every save after the first.
            info.Directory.Create();

            //save to the settings folder
            this.Doc.Save(this.DocPath);
        }

        /// <summary>
        /// Always returns exactly five entries, File1 to File5 in that order, which is the shape
        /// SetMRUs expects. A node that cannot be read gives "" because Get swallows the error.
        /// </summary>
        internal List<string> GetMRUs(string root_path) {
            string mru = "";
            List<string> mrus = new List<string>();

            string node_path = root_path + "/File1";
            mru = base.Get("", node_path);
            mrus.Add(mru);

            node_path = root_path + "/File2";
            mru = base.Get("", node_path);
            mrus.Add(mru);

            node_path = root_path + "/File3";
            mru = base.Get("", node_path);
            mrus.Add(mru);

            node_path = root_path + "/File4";
            mru = base.Get("", node_path);
            mrus.Add(mru);

            node_path = root_path + "/File5";
            mru = base.Get("", node_path);
            mrus.Add(mru);

            return mrus;
        }

        /// <summary>
        /// Needs at least five items. A shorter list throws ArgumentOutOfRangeException, which is
        /// not caught here. Items past the fifth are ignored.
        /// </summary>
        internal void SetMRUs(string root_path, List<string> MRUs) {

            string node_path = root_path + "/File1";
            base.Set("", node_path, MRUs[0]);

            node_path = root_path + "/File2";
            base.Set("", node_path, MRUs[1]);

            node_path = root_path + "/File3";
            base.Set("", node_path, MRUs[2]);

            node_path = root_path + "/File4";
            base.Set("", node_path, MRUs[3]);

            node_path = root_path + "/File5";
            base.Set("", node_path, MRUs[4]);            

        }
      }
}
