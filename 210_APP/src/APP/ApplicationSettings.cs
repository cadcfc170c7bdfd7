namespace APP
{
    using System;
    using System.IO;
    using System.Windows.Forms; //need to add the System.Windows.Forms referenece by using the "Add Reference" option under the projects folder
    using System.Xml; //need to add the System.Xml referenece by using the "Add Reference" option under the projects folder

    /// <summary>
    /// Holds the settings data required by the application
    /// </summary>
    internal class ApplicationSettings
    {
        internal String DocPath = "";
        internal XmlDocument Doc;

        /// <summary>
        /// Class constructor
        /// </summary>
        internal ApplicationSettings(Application app)
        {
            App = app;

            // Only the folder of the running assembly is searched, so the settings file must sit
            // beside the assembly.
            DirectoryInfo dir_info = new DirectoryInfo(App.AssemblyFolderPath);
            FileInfo[] finfo = dir_info.GetFiles("RefTools.xml");
            if (finfo.Length > 0)
            {
                // DocPath stays empty when no settings file is found, and a later load then fails
                // and reports through the message box.
                if (finfo[0].Exists)
                    DocPath = finfo[0].FullName;
            }
        }

        /// <summary>
        /// Method to Load the Application's Settings Document object from a file on disk
        /// </summary>
        internal void LoadSettingsDocument()
        {
            try
            {
                Doc = new XmlDocument();
                // Load throws on a missing file, an empty path or malformed XML; every case lands
                // in the catch below.
                Doc.Load(DocPath);
                return;
            }
            catch (Exception ex)
            {
                // Doc is null after a failed load, so callers must check it before reading
                // settings.
                Doc = null;
                String msg;
                msg = "Exception ocurred when trying to load settings document:\n\n";
                msg += ex.Message;
                MessageBox.Show(msg);
                return;
            }
        }

        private Application App;
    }
}
