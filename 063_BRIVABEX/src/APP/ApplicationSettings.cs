/*
 * Loads an XML settings document from a fixed file name in the application's assembly folder into
 * Doc, and shows any load error in a message box instead of throwing.
 */
using System;
using System.Xml;

namespace APP
{
    internal class ApplicationSettings
    {
        internal Application App;
        internal XmlDocument Doc;
        internal string DocPath = "";

        internal ApplicationSettings(Application app)
        {
            App = app;
            DocPath = App.AssemblyFolderPath + "\\Peltelin.Adhocs.xml";
        }


        internal void LoadSettingsDocument()
        {
            try
            {
                Doc = new XmlDocument();
                // A null resolver keeps the load from fetching external DTDs or entities.
                Doc.XmlResolver = null;
                Doc.Load(DocPath);
            }
            catch (Exception ex)
            {
                string s = "Exception ocurred when trying to load settings document:\n\n";
                s += ex.Message;
                System.Windows.Forms.MessageBox.Show(s);
            }
        }
    }
}
