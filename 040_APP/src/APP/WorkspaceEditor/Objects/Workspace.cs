/*
 * Holds the variable document for one workspace and fills it in a fixed order. First come process
 * environment variables, then variables from the settings XML and locked built-in variables. Next
 * come variables taken from the startup command line, and last the configuration file handed to
 * LoadMethods. The three helper objects get a reference back to this instance and call into it;
 * ConfigFunctionMethods, for example, expands its arguments through ExpandConfigExpression. Each
 * change is appended as an operation, and WorkspaceDocument recomputes the variable every time, so
 * the order and level of the appends decide the result.
 */
using System;

using APP.WorkspaceEditor.Methods;

namespace APP.WorkspaceEditor.Objects
{
    class Workspace
    {
        internal WorkspaceDocument Document;

        internal LoadWorkspaceMethods LoadMethods;
        internal ExpressionMethods ExpressionMethods;
        internal ConfigFunctionMethods ConfigFunctions;

        internal Workspace()
        {
            // Each helper gets this instance, so all three share whatever Document that Load or
            // Initialize sets later.
            LoadMethods = new LoadWorkspaceMethods(this);
            ExpressionMethods = new ExpressionMethods(this);
            ConfigFunctions = new ConfigFunctionMethods(this);
        }

        internal void Load(System.Xml.XmlDocument xmldoc)
        {
            // A fresh document replaces any earlier one, so a second call starts from an empty set
            // of variables.
            Document = new WorkspaceDocument();

            // Environment values go in as Equals at level -2, the starting level of
            // UpdateConfigVarNode. They apply, but any later operation at level -2 or higher
            // overrides them.
            foreach (System.Collections.DictionaryEntry env_var in System.Environment.GetEnvironmentVariables())
                Document.AppendNewConfigVarOperationNode((string)env_var.Key, VariableOperations.Equals, (string)env_var.Value, -2, "", "");

            // With no settings XML only the environment variables are present; the built-in
            // variables and the startup handling below are skipped.
            if (xmldoc == null)
                return;

            string selectSingleNode = "/WorkspaceSettings/EnvironmentVariables/EnvironmentVariable";
            foreach (System.Xml.XmlNode VarNode in xmldoc.SelectNodes(selectSingleNode))
            {
                string configVarName = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(VarNode, "name");
                string configVarValue = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(VarNode, "value");

                configVarName = configVarName.Trim();

                // Blank names are skipped. A name already present (names compare without case)
                // gets another Equals at the same level, so the XML value replaces the environment
                // value.
                if (configVarName.Length > 0)
                    Document.AppendNewConfigVarOperationNode(configVarName, VariableOperations.Equals, configVarValue, -2, "", "");
            }

            // Each built-in is set at level -1 and then locked. UpdateConfigVarNode ignores every
            // operation after a Lock until an Unlock, so configuration lines can't change these
            // values without unlocking them first.
            Document.AppendNewConfigVarOperationNode("_ENGINENAME", VariableOperations.Equals, "MicroStation", -1, "", "");
            Document.AppendNewConfigVarOperationNode("_ENGINENAME", VariableOperations.Lock, "", -1, "", "");
            Document.AppendNewConfigVarOperationNode("_INTELNT", VariableOperations.Equals, "", -1, "", "");
            Document.AppendNewConfigVarOperationNode("_INTELNT", VariableOperations.Lock, "", -1, "", "");
            Document.AppendNewConfigVarOperationNode("_MICROSTATION", VariableOperations.Equals, "", -1, "", "");
            Document.AppendNewConfigVarOperationNode("_MICROSTATION", VariableOperations.Lock, "", -1, "", "");
            Document.AppendNewConfigVarOperationNode("_PLATFORMNAME", VariableOperations.Equals, "intelnt", -1, "", "");
            Document.AppendNewConfigVarOperationNode("_PLATFORMNAME", VariableOperations.Lock, "", -1, "", "");
            Document.AppendNewConfigVarOperationNode("_WINNT", VariableOperations.Equals, "", -1, "", "");
            Document.AppendNewConfigVarOperationNode("_WINNT", VariableOperations.Lock, "", -1, "", "");

            selectSingleNode = "/WorkspaceSettings/StartupString";
            string StartupString = BRIVABEX.Helpers.XmlHelper.GetInnerText(xmldoc, selectSingleNode);

            // Splitting on the double quote makes the text between quotes one part. For
            // "\"C:/p/app.exe\" \"-wcw.cfg\"", part 1 is the executable and part 3 is "-wcw.cfg";
            // whitespace-only parts are skipped below. Unquoted arguments that follow one another
            // stay together in one part.
            string[] parts = StartupString.Split('"');

            // Fewer than two parts means there is no quoted executable. Loading stops here with
            // only the environment, XML and built-in variables.
            if (parts.Length < 2)
                return;

            string ustationpath = "";
            string mslibdir = "";
            string msrootdir = "";

            try
            {
                ustationpath = parts[1].Trim();

                if (ustationpath.Length <= 0)
                {
                    System.Windows.Forms.MessageBox.Show("No path specified to executable.\n\n" + StartupString, "Workspace Editor");
                    return;
                }

                //
                // for civil apps, store civdllmapfile locations
                //
                string AppFileName = System.IO.Path.GetFileName( ustationpath );
                AppFileName = AppFileName.Trim();
                // When the file name equals the first name tested (ignoring case), the given path
                // is used as is and must exist. Any other name is resolved through
                // FindUstationExe.
                if (AppFileName.ToUpper() == "USTATION.EXE")
                {
                    if (!System.IO.File.Exists(ustationpath))
                    {
                        System.Windows.Forms.MessageBox.Show("Specified executable doesn't exist.\n\n" + ustationpath, "Workspace Editor");
                        return;
                    }
                }
                else
                {
                    if( AppFileName.ToUpper() == "INROADS.EXE" )
                    {
                        try
                        {
                            // For the second name tested, the map file and Path entries are added
                            // at level 0 before the executable is looked up. Any failure here is
                            // ignored.
                            string ExeDir = System.IO.Path.GetDirectoryName(ustationpath);

                            ExeDir = ExeDir.ToUpper();

                            string civdllmapfile = System.IO.Path.Combine(ExeDir, "CIVUSTMK.ma");

                            Document.AppendNewConfigVarOperationNode("MS_DGNAPPS", VariableOperations.Equals, civdllmapfile, 0, "", "");
                            Document.AppendNewConfigVarOperationNode("Path", VariableOperations.Append, ExeDir, 0, "", "");
                            Document.AppendNewConfigVarOperationNode("Path", VariableOperations.Append, ExeDir, 0, "", "");
                        }
                        catch
                        {
                            //
                            // ignore all failures
                            //
                        }
                    }

                    ustationpath = FindUstationExe(ustationpath);
                    if (ustationpath.Length <= 0)
                    {
                        System.Windows.Forms.MessageBox.Show("Unable to find ustation.exe for specified startup.\n\n" + StartupString, "Workspace Editor");
                        return;
                    }
                }

                // The executable's folder becomes mslibdir, and msrootdir is that folder with a
                // trailing backslash. For example, "C:\P\bin\app.exe" gives "C:\P\bin" and
                // "C:\P\bin\".
                System.IO.DirectoryInfo parentDir = System.IO.Directory.GetParent(ustationpath);
                mslibdir = parentDir.FullName;
                msrootdir = mslibdir.Trim();

                if (!msrootdir.EndsWith("\\") && !msrootdir.EndsWith("/"))
                    msrootdir += "\\";
            }
            catch
            {
                // Any exception in the block above ends loading silently, before the version,
                // folder and command-line variables are added.
                return;
            }

            // The returned name, such as "_VERSION80", is itself defined with an empty value and
            // locked. Its presence, not its value, is what IsConfigVarDefined can test.
            string MicroStation_Version = GetMicroStationVersion(ustationpath);

            Document.AppendNewConfigVarOperationNode(MicroStation_Version, VariableOperations.Equals, "", -1, "", "");
            Document.AppendNewConfigVarOperationNode(MicroStation_Version, VariableOperations.Lock, "", -1, "", "");
            // The root and work folders both start as the executable's folder with a trailing
            // backslash, and both are locked at level -1.
            Document.AppendNewConfigVarOperationNode("_ROOTDIR", VariableOperations.Equals, msrootdir, -1, "", "");
            Document.AppendNewConfigVarOperationNode("_ROOTDIR", VariableOperations.Lock, "", -1, "", "");
            Document.AppendNewConfigVarOperationNode("_WORKDIR", VariableOperations.Equals, msrootdir, -1, "", "");
            Document.AppendNewConfigVarOperationNode("_WORKDIR", VariableOperations.Lock, "", -1, "", "");

            string worksetfile = "";

            // Parts from index 2 on are the arguments that follow the executable.
            for (int i = 2; i < parts.Length; i++)
            {
                string param = parts[i].Trim();

                if (param == "")
                    continue;

                // Switch letters are compared in lower case, but the data after the first three
                // characters keeps its case; "-WSNAME=val" appends NAME = val at level 0. A part
                // no longer than three characters, or one not starting with '-', goes to the else
                // branch.
                if (param.StartsWith("-") && param.Length > 3)
                {
                    string switchstr = param.ToLower();
                    string switchdata = param.Substring(3);

                    // Only the last -wc seen is kept, and it replaces the default mslocal.cfg path
                    // below.
                    if (switchstr.StartsWith("-wc"))
                    {
                        worksetfile = switchdata;
                    }
                    else if (switchstr.StartsWith("-wr"))
                    {
                        Document.AppendNewConfigVarOperationNode("_USTN_WORKSPACEROOT", VariableOperations.Equals, switchdata, 0, "", "");
                    }
                    else if (switchstr.StartsWith("-ws"))
                    {
                        // The name before '=' must not be empty. Only the text between the first
                        // and second '=' becomes the value, so "-wsA=b=c" sets A to "b".
                        if (switchdata.IndexOf("=") > 0)
                        {
                            string[] nameValue = switchdata.Split('=');
                            Document.AppendNewConfigVarOperationNode(nameValue[0], VariableOperations.Equals, nameValue[1], 0, "", "");
                        }
                    }
                    else if (switchstr.StartsWith("-wa"))
                    {
                        // These switch variables are set and locked at level 0, so later
                        // configuration lines can't change them unless they unlock them.
                        Document.AppendNewConfigVarOperationNode("MS_INITAPPS", VariableOperations.Equals, switchdata, 0, "", "");
                        Document.AppendNewConfigVarOperationNode("MS_INITAPPS", VariableOperations.Lock, "", 0, "", "");
                    }
                    else if (switchstr.StartsWith("-wu"))
                    {
                        Document.AppendNewConfigVarOperationNode("_USTN_USERNAME", VariableOperations.Equals, switchdata, 0, "", "");
                        Document.AppendNewConfigVarOperationNode("_USTN_USERNAME", VariableOperations.Lock, "", 0, "", "");
                    }
                    else if (switchstr.StartsWith("-wp"))
                    {
                        Document.AppendNewConfigVarOperationNode("_USTN_PROJECTNAME", VariableOperations.Equals, switchdata, 0, "", "");
                        Document.AppendNewConfigVarOperationNode("_USTN_PROJECTNAME", VariableOperations.Lock, "", 0, "", "");
                    }
                    else if (switchstr.StartsWith("-wi"))
                    {
                        Document.AppendNewConfigVarOperationNode("_USTN_USERINTNAME", VariableOperations.Equals, switchdata, 0, "", "");
                        Document.AppendNewConfigVarOperationNode("_USTN_USERINTNAME", VariableOperations.Lock, "", 0, "", "");
                    }
                }
                else
                {
                    // Any other part becomes _DGNFILE, and its folder becomes _DGNDIR; a later
                    // such part replaces both. If GetDirectoryName throws, only _DGNFILE is set.
                    Document.AppendNewConfigVarOperationNode("_DGNFILE", VariableOperations.Equals, param, 0, "", "");

                    try
                    {
                        string dgnfilepath = System.IO.Path.GetDirectoryName(param);
                        Document.AppendNewConfigVarOperationNode("_DGNDIR", VariableOperations.Equals, dgnfilepath, 0, "", "");
                    }
                    catch
                    { }
                }
            }

            string mslocal = "";

            if (worksetfile.Length > 0)
            {
                //
                // The ustation.exe -wc (workset) mode overrides the mslib mode.
                //
                mslocal = worksetfile;
            }
            else
            {
                // Without -wc, the file read is config\mslocal.cfg inside the executable's folder.
                mslocal = System.IO.Path.Combine(mslibdir, "config\\mslocal.cfg");
            }

            // The chosen file is read into the same document after all the seeded variables, so
            // its operations are applied on top of them.
            LoadMethods.Load(mslocal);
        }

        /// <summary>
        /// Seeds a fresh document with environment variables only, the same first step that
        /// Load(XmlDocument) takes.
        /// </summary>
        internal void Initialize()
        {
            Document = new WorkspaceDocument();

            foreach (System.Collections.DictionaryEntry env_var in System.Environment.GetEnvironmentVariables())
                Document.AppendNewConfigVarOperationNode((string)env_var.Key, VariableOperations.Equals, (string)env_var.Value, -2, "", "");
        }

        /// <summary>
        /// A document is created only when none exists, so repeated calls add more files to the
        /// same set of variables.
        /// </summary>
        internal void Load(string config_filepath)
        {
            if (Document == null)
                Initialize();

            LoadMethods.Load(config_filepath);           
        }

        /// <summary>
        /// Finds the version name by matching the executable path against the PathName value of
        /// each subkey of regkey under HKLM. Both sides are trimmed, upper-cased and given
        /// backslashes before comparing. Returns "_VERSION??" when the key is missing, has no
        /// subkeys, or no path matches.
        /// </summary>
        internal string GetMicroStationVersion(string exepath)
        {
            string uver = "_VERSION??";

            try
            {
                exepath = exepath.Trim().ToUpper();
                exepath = exepath.Replace("/", "\\");

                string regkey = "Software\\Bentley\\MicroStation";
                string[] SubKeys = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(regkey).GetSubKeyNames();
                if (SubKeys.Length == 0)
                    throw new Exception();

                foreach (string SubKey in SubKeys)
                {
                    try
                    {
                        // Only five-character subkeys such as "08.11" are checked. A subkey that
                        // can't be opened, or one with a missing PathName, throws into the inner
                        // catch and is skipped.
                        if (SubKey.Length != 5)
                            continue;

                        string msregkey = regkey + "\\" + SubKey;

                        Microsoft.Win32.RegistryKey key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(msregkey);
                        if (key == null)
                            throw new Exception();

                        string ustation_path = (string)key.GetValue("PathName");
                        ustation_path = ustation_path.Trim();
                        if (ustation_path.Length <= 0)
                            throw new Exception();

                        ustation_path = ustation_path.ToUpper();
                        ustation_path = ustation_path.Replace("/", "\\");

                        if (exepath == ustation_path)
                        {
                            // The first two characters pick the name, so "07.01" gives
                            // "_VERSION70". Under "08", only the exact key "08.09" gives
                            // "_VERSION89". A matching key with any other prefix lets the loop go
                            // on.
                            if (SubKey.Substring(0, 2) == "05")
                            {
                                uver = "_VERSION50";
                                break;
                            }
                            else if (SubKey.Substring(0, 2) == "06")
                            {
                                uver = "_VERSION60";
                                break;
                            }
                            else if (SubKey.Substring(0, 2) == "07")
                            {
                                uver = "_VERSION70";
                                break;
                            }
                            else if (SubKey.Substring(0, 2) == "08")
                            {
                                if (SubKey == "08.09")
                                {
                                    uver = "_VERSION89";
                                    break;
                                }

                                uver = "_VERSION80";
                                break;
                            }
                            else if (SubKey.Substring(0, 2) == "09")
                            {
                                uver = "_VERSION90";
                                break;
                            }
                        }
                    }
                    catch
                    { }
                }
            }
            catch
            { }

            return (uver);
        }

        /// <summary>
        /// Looks for the fixed executable name in the given file's folder, its parent and its
        /// grandparent, then in two fixed subfolders of the grandparent. It returns the first path
        /// that exists, so for C:\A\B\C\x.exe it tries C:\A\B\C, C:\A\B, then C:\A and below. Any
        /// exception, such as a path too short to have a grandparent, ends the search with "".
        /// </summary>
        private string FindUstationExe(string filepath)
        {
            try
            {
                System.IO.FileInfo base_file = new System.IO.FileInfo(filepath);

                System.IO.DirectoryInfo base_dir = base_file.Directory;
                string fullpath = System.IO.Path.Combine(base_dir.FullName, "Ustation.exe");
                if (System.IO.File.Exists(fullpath))
                    return (fullpath);

                base_dir = base_file.Directory.Parent;
                fullpath = System.IO.Path.Combine(base_dir.FullName, "Ustation.exe");
                if (System.IO.File.Exists(fullpath))
                    return (fullpath);

                base_dir = base_file.Directory.Parent.Parent;
                fullpath = System.IO.Path.Combine(base_dir.FullName, "Ustation.exe");
                if (System.IO.File.Exists(fullpath))
                    return (fullpath);

                fullpath = System.IO.Path.Combine(base_dir.FullName, "MicroStation\\Ustation.exe");
                if (System.IO.File.Exists(fullpath))
                    return (fullpath);

                fullpath = System.IO.Path.Combine(base_dir.FullName, "Program\\MicroStation\\Ustation.exe");
                if (System.IO.File.Exists(fullpath))
                    return (fullpath);
            }
            catch
            { }

            return ("");
        }


        /// <summary>
        /// Returns true whenever a Variable node exists, even with an empty value or only a Lock,
        /// because any appended operation creates the node.
        /// </summary>
        internal bool IsConfigVarDefined(string config_name)
        {
            System.Xml.XmlNode config_node = Document.GetConfigVarNode(config_name);

            if (config_node == null)
                return (false);

            return (true);
        }

        /// <summary>
        /// Operators are searched over the whole expression in the order '=', '&gt;', '&lt;', ':',
        /// not by position, so "P=c:/a&gt;b" sets P to "c:/a&gt;b". The name must not be empty and
        /// is not trimmed. '=' accepts an empty value, while the other three ignore one. An
        /// expression with no operator does nothing.
        /// </summary>
        internal void SetConfigValue(string config_expression)
        {
            int index = config_expression.IndexOf("=");
            if (index > 0)
            {
                string attrib_name = config_expression.Substring(0, index);

                string attrib_value = "";

                if (index < config_expression.Length)
                    attrib_value = config_expression.Substring(index + 1);

                SetConfigValue(attrib_name, attrib_value);
                return;
            }

            index = config_expression.IndexOf(">");
            if (index > 0)
            {
                string attrib_name = config_expression.Substring(0, index);

                string attrib_value = "";

                if (index < config_expression.Length)
                    attrib_value = config_expression.Substring(index + 1);

                if (attrib_value.Length > 0)
                    SetConfigValue(attrib_name, attrib_value, VariableOperations.Append);
                return;
            }

            index = config_expression.IndexOf("<");
            if (index > 0)
            {
                string attrib_name = config_expression.Substring(0, index);

                string attrib_value = "";

                if (index < config_expression.Length)
                    attrib_value = config_expression.Substring(index + 1);

                if (attrib_value.Length > 0)
                    SetConfigValue(attrib_name, attrib_value, VariableOperations.Prepend);
                return;
            }

            index = config_expression.IndexOf(":");
            if (index > 0)
            {
                string attrib_name = config_expression.Substring(0, index);

                string attrib_value = "";

                if (index < config_expression.Length)
                    attrib_value = config_expression.Substring(index + 1);

                if (attrib_value.Length > 0)
                    SetConfigValue(attrib_name, attrib_value, VariableOperations.EqualsIfUndefined);
                return;
            }
        }

        /// <summary>
        /// Without a level, operations go in at level 5, above every seeded level, so they apply.
        /// After that, UpdateConfigVarNode skips any later operation on that variable whose level
        /// is lower.
        /// </summary>
        internal void SetConfigValue(string config_name, string config_value)
        {
            SetConfigValue(config_name, config_value, VariableOperations.Equals, 5);
        }

        internal void SetConfigValue(string config_name, string config_value, VariableOperations config_operation)
        {
            SetConfigValue(config_name, config_value, config_operation, 5);
        }

        internal void SetConfigValue(string config_name, string config_value, VariableOperations config_operation, int config_level)
        {
            Document.AppendNewConfigVarOperationNode(config_name, config_operation, config_value, config_level, "", "");
        }

        internal string GetConfigValue(string config_name)
        {
            return GetConfigVar(config_name, false);
        }

        /// <summary>
        /// With expand, the name is wrapped as $(name) and resolved by ExpressionMethods. Without
        /// it, the stored value attribute is returned as is, or "" for an undefined name. Names
        /// match without regard to case.
        /// </summary>
        internal string GetConfigVar(string config_name, bool expand)
        {
            string config_value = "";
            if (expand)
            {
                string expression = "$(" + config_name + ")";
                config_value = ExpressionMethods.Expand(expression);
            }
            else
            {
                System.Xml.XmlNode configvar_node = Document.GetConfigVarNode(config_name);

                if (configvar_node != null)
                    config_value = configvar_node.Attributes["value"].Value;
            }

            return (config_value);
        }

        /// <summary>
        /// This method and ExplodeConfigExpression both pass straight through to ExpressionMethods.
        /// </summary>
        internal string ExpandConfigExpression(string expression)
        {
            return (ExpressionMethods.Expand(expression));
        }

        internal string ExplodeConfigExpression(string expression)
        {
            return (ExpressionMethods.Explode(expression));
        }
    }
}
