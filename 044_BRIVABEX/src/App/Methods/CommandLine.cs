/*
 * Reads a '|'-separated string of NAME=value pairs and applies it to the application's settings
 * document. The public LoadSettingsDocument(string) clears the settings and the three stored
 * values, parses the string, and then loads the document. Loading uses either a named batch XML
 * file or the default document. After that, it overrides the design-file folder and MicroStation
 * settings from the FOLDER and USTN values. Parsing must come first, because the private overload
 * reads the fields the parser fills.
 */
using System;
using System.IO;
using System.Windows.Forms;

namespace BRIVABEX.App.Methods
{
    class CommandLine
    {
        internal Application App;

        // Interpretation of command line parameters

        private string ParameterFOLDER = "";
        private string ParameterBATCH = "";
        private string ParameterUSTN = "";

        // Constructor

        internal CommandLine(Application app)
        {
            this.App = app;
        }

        internal void LoadSettingsDocument(string parameter_string)
        {
            this.App.SettingsDocument.Clear();
            ParameterFOLDER = "";
            ParameterBATCH = "";
            ParameterUSTN = "";
            LoadParameters(parameter_string);
            LoadSettingsDocument();
        }

        private void LoadParameters(string parameter_string)
        {
            string[] arg = parameter_string.Split('|'); // MicroStation always adds space character at end of the string
            int p;
            string a, v, s;
            foreach (string cl in arg)
            {
                try
                {
                    p = cl.IndexOf("=");
                    // Entries with no '=' or with '=' as the first character are skipped. Unknown
                    // names are ignored, and the empty catch discards any error in a single entry.
                    if (p <= 0) { continue; }
                    a = cl.Substring(0, p).Trim().ToUpper();
                    v = "";
                    if (cl.Length > p + 1) { v = cl.Substring(p + 1).Trim(); }
                    if (a == "FOLDER") { ParameterFOLDER = v; continue; }
                    // ".xml" is appended unless the value already ends with it in any case: "jobA"
                    // becomes "jobA.xml", while "jobA.XML" stays as it is.
                    if (a == "BATCH") { ParameterBATCH = v.Trim(); s = ParameterBATCH.ToUpper(); if (!s.EndsWith(".XML")) { ParameterBATCH += ".xml"; } continue; }
                    if (a == "USTN") { ParameterUSTN = v; continue; }
                }
                catch { }
            }
        }

        private void LoadSettingsDocument()
        {
            if (ParameterBATCH.Length > 0)
            {
                // A value containing a slash or backslash is used as a path as given. Otherwise it
                // is looked for in the assembly's folder. A missing file throws in both cases.
                if (ParameterBATCH.IndexOf("/") >= 0 || ParameterBATCH.IndexOf(@"\") >= 0)
                {
                    if (!File.Exists(ParameterBATCH)) { throw new Exception("Specified Batch Settings Document not found: " + ParameterBATCH); }
                }
                else
                {
                    ParameterBATCH = App.AssemblyFolderPath + @"\" + ParameterBATCH;
                    if (!File.Exists(ParameterBATCH)) { throw new Exception("Specified Batch Settings Document not found: " + ParameterBATCH); }
                }
                this.App.SettingsDocument.LoadDocument(ParameterBATCH);
            }
            else
            {
                this.App.SettingsDocument.LoadDocument();
            }

            if (ParameterFOLDER.Length > 0)
            {
                // FOLDER has the form "path*flag". An empty path keeps the loaded folder. A flag
                // of "0" turns subfolders off and any other flag turns them on, so "C:\d*1" sets
                // folder C:\d with Subfolders True.
                string[] arg = ParameterFOLDER.Split('*');
                string s;
                s = arg[0].Trim();
                if (s.Length > 0) { this.App.SettingsDocument.SetDesignFiles("Folder", s); }
                if (arg.Length > 1)
                {
                    string p = arg[1].Trim();
                    if (p == "0")
                    {
                        this.App.SettingsDocument.SetDesignFiles("Subfolders", "False");
                    }
                    else
                    {
                        this.App.SettingsDocument.SetDesignFiles("Subfolders", "True");
                    }
                }
            }

            if (ParameterUSTN.Length > 0)
            {
                string[] arg = ParameterUSTN.Split('*');
                if (arg[0].Trim().Length > 0) { this.App.SettingsDocument.SetMicroStation("FilePath", arg[0].Trim()); }
                // Parameters are set whenever an asterisk is present, even if nothing follows it.
                if (arg.Length > 1) { this.App.SettingsDocument.SetMicroStation("Parameters", arg[1].Trim()); }
            }
        }

    }
}
