/*
 * Finds a design file's project and component folders, parses and formats sheet numbers, and picks
 * a sheet's component and sort order from rules in App.SettingsMetaData. Both folder lookups walk
 * up from the file's directory to the first directory that holds a _META_INFO subfolder.
 * SetProjectPaths stores the results on App and then asks App.Settings to reload its settings
 * document. GetSheetNumberSegments splits a sheet number into prefix, digits and suffix, and the
 * formatting and rule-matching methods build on that split. Many methods swallow exceptions and
 * return a default such as "", -1, null, 1 or "99.999" instead of throwing.
 */
namespace BRIVABEX.SheetInfo.Methods
{
    internal partial class SheetInfo
    {
        internal Application App;

        internal SheetInfo(Application app) { App = app; }

        internal void SetProjectPaths()
        {
            // The host is asked for the active design file path by message string; the overload
            // below does the work.
            string dgn_path = App.SendMessage("GetCurrentDesignFilePath");
            SetProjectPaths(dgn_path);
        }

        internal void SetProjectPaths(string dgn_path)
        {
            // All four paths are reset first, so any failure below leaves them empty rather than
            // holding values from an earlier file.
            App.ProjectFolderPath = "";
            App.ProjectIndexPath = "";
            App.ComponentFolderName = "";
            App.ComponentIndexPath = "";

            try
            {
                // An empty path jumps to the catch and leaves every path blank; a null path fails
                // the same way.
                if (dgn_path.Length <= 0) throw new System.Exception();
                App.ProjectFolderPath = App.SheetInfo.GetProjectRoot(dgn_path);
                // GetProjectRoot returns its input unchanged when no _META_INFO folder is found,
                // so equality here means the file is not inside a project.
                if (App.ProjectFolderPath == dgn_path)
                {
                    App.ProjectFolderPath = "";
                    throw new System.Exception();
                }
                // A trailing backslash is ensured so the file names below can be appended
                // directly.
                if (!App.ProjectFolderPath.EndsWith(@"\"))
                    App.ProjectFolderPath += @"\";

                App.ComponentFolderName = App.SheetInfo.GetComponentFolderName(dgn_path);
            }
            catch { }

            if (App.ProjectFolderPath.Length > 0)
            {
                // Example: project folder C:\Proj\ with component folder ELEC gives
                // C:\Proj\SheetInfo.xml and C:\Proj\ELEC\SheetInfo.xml.
                App.ProjectIndexPath = App.ProjectFolderPath + @"SheetInfo.xml";

                if (App.ComponentFolderName.Length > 0)
                    App.ComponentIndexPath = App.ProjectFolderPath + App.ComponentFolderName + @"\SheetInfo.xml";
            }

            // The reload runs even when no project was found and the paths are blank.
            App.Settings.LoadSettingsDocument();
        }


        /// <summary>
        /// Example: "a-12b" splits into A, 12 and B, which gives "A-0012B". Input with no digits
        /// gets "0000", and blank input returns "undefined".
        /// </summary>
        internal string FormatSheetNumber(string sheet_number)
        {
            sheet_number = sheet_number.Trim();
            if (sheet_number.Length <= 0) return "undefined";

            string formatted_number = "";
            string sheetnum_prefix = "";
            string sheetnum_number = "";
            string sheetnum_suffix = "";
            GetSheetNumberSegments(sheet_number,
                                   out sheetnum_prefix, out sheetnum_number, out sheetnum_suffix);

            //--- Build formatted sheet number ---
            if (sheetnum_prefix.Length > 0)
                formatted_number = sheetnum_prefix + "-";

            if (sheetnum_number.Length > 0)
            {
                // "0000" sets a minimum width only, so 12345 stays "12345". A digit run that
                // overflows int throws, is cleared, and then becomes "0000".
                try { sheetnum_number = int.Parse(sheetnum_number).ToString("0000"); }
                catch { sheetnum_number = ""; }
            }

            if (sheetnum_number.Length <= 0) sheetnum_number = "0000";

            formatted_number += sheetnum_number;

            formatted_number += sheetnum_suffix;

            formatted_number = formatted_number.Trim();

            return formatted_number;
        }

        internal string GetSheetNumberPrefix(string sheet_number)
        {
            string sheetnum_prefix = "";
            string sheetnum_number = "";
            string sheetnum_suffix = "";

            GetSheetNumberSegments(sheet_number,
                                   out sheetnum_prefix, out sheetnum_number, out sheetnum_suffix);
            return sheetnum_prefix;
        }

        /// <summary>
        /// Returns 0 when the sheet number has no digits or the digits overflow int.
        /// </summary>
        internal int GetSheetNumber(string sheet_number)
        {
            string sheetnum_prefix = "";
            string sheetnum_number = "";
            string sheetnum_suffix = "";
            GetSheetNumberSegments(sheet_number,
                                   out sheetnum_prefix, out sheetnum_number, out sheetnum_suffix);

            int sheetnum = 0;
            try { sheetnum = int.Parse(sheetnum_number); }
            catch { }

            return sheetnum;
        }

        /// <summary>
        /// The prefix ends at the first hyphen, or, if there is none, at the first space or digit.
        /// The number is the run of digits starting at the first digit from that point. The suffix
        /// is everything from the first non-digit after that run. Example: "E 101A" gives "E",
        /// "101" and "A". Input with no hyphen, space or digit, such as "TITLE", becomes all
        /// prefix.
        /// </summary>
        internal void GetSheetNumberSegments(string sheetnum_in,
                    out string sheetnum_prefix,
                    out string sheetnum_number,
                    out string sheetnum_suffix)
        {
            //  Parses a sheet number into its component prefix, number, and suffix.
            //  NOTE:       ASSUMES sheet number segments
            //              PREFIX-NUMBERSUFFIX
            sheetnum_prefix = "";
            sheetnum_number = "";
            sheetnum_suffix = "";

            // A null input throws inside the try and yields three empty strings.
            try
            {
                char[] delimiter_chars = {' ','0','1','2','3','4','5','6','7','8','9'};

                int index = sheetnum_in.IndexOf("-");
                if (index < 0)
                    index = sheetnum_in.IndexOfAny(delimiter_chars);

                if (index >= 0)
                {
                    sheetnum_prefix = sheetnum_in.Substring(0, index);

                    // If no digit follows the hyphen, index stays on the hyphen. The next loop
                    // then takes the rest as suffix. Example: "AB-X" gives prefix "AB", no number
                    // and suffix "X" after the hyphen is trimmed.
                    for (int i=index; i<sheetnum_in.Length; i++)
                    {
                        if (System.Char.IsDigit(sheetnum_in[i]))
                        {
                            index = i;
                            break;
                        }
                    }               
                }
                else
                {
                    sheetnum_prefix = sheetnum_in;
                    // The throw skips digit parsing, but the trimming after the catch still runs.
                    throw new System.Exception();
                }

                // Digits after the suffix begins stay in the suffix. Example: "A1B2" gives number
                // "1" and suffix "B2".
                for (int i=index; i<sheetnum_in.Length; i++)
                {
                    if (System.Char.IsDigit(sheetnum_in[i]))
                        sheetnum_number += sheetnum_in[i];
                    else
                    {
                        sheetnum_suffix = sheetnum_in.Substring(i);
                        break;
                    }
                }               
            }
            catch {};

            // Spaces and hyphens are trimmed only from the ends. The prefix and suffix are
            // upper-cased so rule comparisons can be made in upper case.
            char[] trim_chars = {'-'};
            sheetnum_prefix = sheetnum_prefix.Trim().Trim(trim_chars).ToUpper();
            sheetnum_number = sheetnum_number.Trim().Trim(trim_chars);
            sheetnum_suffix = sheetnum_suffix.Trim().Trim(trim_chars).ToUpper();
        }

        /// <summary>
        /// Walks from the file's directory toward the drive root and returns the first directory
        /// containing _META_INFO. If none is found or an error occurs, it returns the input path
        /// itself, which SetProjectPaths uses to detect failure.
        /// </summary>
        internal string GetProjectRoot(string fullfilepath)
        {
            string root_folder = "";

            try
            {
                System.IO.FileInfo fi = new System.IO.FileInfo(fullfilepath);
                System.IO.DirectoryInfo di = fi.Directory;
                while (di != null)
                {
                    string meta_root = di.FullName + @"\" + @"_META_INFO";
                    if (System.IO.Directory.Exists(meta_root))
                    {
                        root_folder = di.FullName.Trim();
                        break;
                    }

                    di = di.Parent;
                }
            }
            catch {};

            if (root_folder.Length <= 0) root_folder = fullfilepath;
            return root_folder;
        }

        /// <summary>
        /// Reads the SheetInfo.xml beside the project root with XmlResolver cleared. If no root is
        /// found, the path is built under the file itself, so nothing is found and null is
        /// returned, as it is on any load error.
        /// </summary>
        internal System.Xml.XmlDocument GetProjectIndex(string fullfilepath)
        {
            try
            {
                string root_folder = GetProjectRoot(fullfilepath);
                string index_path = root_folder + @"\SheetInfo.xml";
                if (System.IO.File.Exists(index_path))
                {
                    System.Xml.XmlDocument doc = new System.Xml.XmlDocument();
                    doc.XmlResolver = null;
                    doc.Load(index_path);
                    return doc;
                }

            }
            catch {}

            return null;
        }

        /// <summary>
        /// Uses the same upward walk but returns, upper-cased, the directory just below the project
        /// root on the file's path. Example: C:\Proj\Elec\Sheets\a.dgn with _META_INFO in C:\Proj
        /// gives "ELEC". A file directly in the root, or one with no root, gives "".
        /// </summary>
        internal string GetComponentFolderName(string fullfilepath)
        {
            //--- Find the component/discipline root and return the component folder name ---
            string component_name = "";
            try
            {
                System.IO.FileInfo fi = new System.IO.FileInfo(fullfilepath);
                System.IO.DirectoryInfo di = fi.Directory;
                System.IO.DirectoryInfo parent_di = null;
                while (di != null)
                {
                    string meta_root = di.FullName + @"\" + @"_META_INFO";
                    if (System.IO.Directory.Exists(meta_root))
                    {
                        // parent_di is still null only when the file's own directory is the root.
                        if (parent_di == null) break;
                        component_name = parent_di.Name;
                        break;
                    }

                    parent_di = di;
                    di = di.Parent;
                }
            }
            catch {};

            component_name = component_name.Trim().ToUpper();
            return component_name;
        }

        /// <summary>
        /// Matches the Component whose ref_id attribute equals the number. A missing section,
        /// element or name attribute gives "".
        /// </summary>
        internal string GetComponentName(int component_sequence_number)
        {
            //  Queries the settings metadata to determine the name assigned to a component number.
            
            //--- Validate the settings document ---
            System.Xml.XmlNode component_definitions = App.SettingsMetaData.SelectSingleNode("/SheetInfoSettingsMetaData/ComponentDefinitions");
            if (component_definitions == null) return "";

            string component_name = "";

            try
            {
                string xpath = @"./Components/Component[@ref_id='" + component_sequence_number.ToString() + "']";
                System.Xml.XmlNode component_definition = component_definitions.SelectSingleNode(xpath);
                if (component_definition != null)
                    component_name = component_definition.Attributes["name"].Value;
            }
            catch {}

            component_name = component_name.Trim();
            return component_name;
        }

        /// <summary>
        /// Uses the same lookup as GetComponentName but returns the prefix attribute.
        /// </summary>
        internal string GetComponentPrefix(int component_sequence_number)
        {
            //  Queries the settings metadata to determine the prefix assigned to a component number.
            
            //--- Validate the settings document ---
            System.Xml.XmlNode component_definitions = App.SettingsMetaData.SelectSingleNode("/SheetInfoSettingsMetaData/ComponentDefinitions");
            if (component_definitions == null) return "";

            string component_prefix = "";

            try
            {
                string xpath = @"./Components/Component[@ref_id='" + component_sequence_number.ToString() + "']";
                System.Xml.XmlNode component_definition = component_definitions.SelectSingleNode(xpath);
                if (component_definition != null)
                    component_prefix = component_definition.Attributes["prefix"].Value;
            }
            catch {}

            component_prefix = component_prefix.Trim();
            return component_prefix;
        }

        
        /// <summary>
        /// Compares values numerically, so "10" matches "10.0". Unparsable entries and an
        /// unparsable search string both count as 0, so they match each other. Returns the first
        /// matching index, or -1 when nothing matches.
        /// </summary>
        private int SearchArrayListAsDouble(System.Collections.ArrayList arraylist, string search_string)
        {
            double double_search_string = 0;
            try { double_search_string = double.Parse(search_string); }
            catch {};

            int index = 0;
            foreach (object item in arraylist)
            {
                double double_field_value = 0;
                try { double_field_value = double.Parse(item.ToString()); }
                catch {};

                if (double_field_value == double_search_string) break;

                index++;
            }

            if (index == arraylist.Count) return -1;

            return index;
        }       

        /// <summary>
        /// Returns a 1-based position in a grid whose column x values and row y values are comma
        /// lists; if neither list has a comma, it returns 1. Example: x "0,10,20", y "0,5", point
        /// (10,5): column 1, row 1, rows 2 and columns 3. Ordering 1 gives 1*2+1+1=4, ordering 2
        /// gives 1*2+(2-1)=3, and ordering 3 gives 1*3+1+1=5.
        /// </summary>
        internal int GetSheetPosition(string x_points_string, string y_points_string, 
                                      string x_point, string y_point, 
                                      int sheet_ordering)
        {
            int sheet_position = 1;

            try
            {
                if (x_points_string.IndexOf(",") < 0 && y_points_string.IndexOf(",") < 0)
                    return sheet_position;

                //--- Load the points ---
                string[] x_points = x_points_string.Split(',');
                string[] y_points = y_points_string.Split(',');
                System.Collections.ArrayList x_points_list = new System.Collections.ArrayList(x_points);
                System.Collections.ArrayList y_points_list = new System.Collections.ArrayList(y_points);

                int column = SearchArrayListAsDouble(x_points_list, x_point);
                int row = SearchArrayListAsDouble(y_points_list, y_point);
                int rows = y_points_list.Count;
                int columns = x_points_list.Count;

                //--- Calculate the sheet position ---
                if (sheet_ordering < 1 || sheet_ordering > 3) sheet_ordering = 1;
                //  Left to Right
                if (sheet_ordering == 1)
                    sheet_position = ((column * rows) + row) + 1;   
                //  Right to Left
                if (sheet_ordering == 2)
                    sheet_position = ((column * rows) + (rows - row));  
                //  Bottom to Top
                if (sheet_ordering == 3)
                    sheet_position = ((row * columns) + column) + 1;        
            }
            catch {}

            return sheet_position;
        }

        /// <summary>
        /// Builds the sort key "CC.DDD.filename" from the first matching rule under
        /// SheetSetOrdering/OrderingRules, or from the defaults on OrderingRules. Example:
        /// component 3, order 12, file a.dgn gives "03.012.a.dgn". A missing section or an
        /// unparsable default returns "99.999". In that case component_id stays -1 unless its
        /// default had already been read.
        /// </summary>
        internal string GetSheetSetDgnOrder(string sheet_number,                    
                                            string dgn_fullpath, out int component_id)
        {
            component_id = -1;
            int dgn_order = -1;
            string sheetset_dgn_order = "99.999";

            //--- Get components of sheet number ---
            try { sheet_number = sheet_number.Trim().ToUpper(); }
            catch { return sheetset_dgn_order; }
            
            //--- Get the sheet set ordering ---
            System.Xml.XmlNode sheet_set_ordering = App.SettingsMetaData.SelectSingleNode("/SheetInfoSettingsMetaData/SheetSetOrdering");
            if (sheet_set_ordering == null) return sheetset_dgn_order;
            
            System.Xml.XmlNode ordering_rules = sheet_set_ordering.SelectSingleNode(@"./OrderingRules");
            if (ordering_rules == null) return sheetset_dgn_order;

            //--- Get the facts ---
            string sheetnum_prefix = App.SheetInfo.GetSheetNumberPrefix(sheet_number);
            string component_folder = App.SheetInfo.GetComponentFolderName(dgn_fullpath);
            string dgnfilename = System.IO.Path.GetFileName(dgn_fullpath);

            //--- Get the default values ---
            try { component_id = int.Parse(ordering_rules.Attributes["default_component_id"].Value); }
            catch { return sheetset_dgn_order; }

            try { dgn_order = int.Parse(ordering_rules.Attributes["default_dgn_order"].Value); }
            catch { return sheetset_dgn_order; }

            //--- Evaluate the ordering rules ---
            foreach (System.Xml.XmlNode orderrule in ordering_rules.ChildNodes)
            {
                // Rules are tried in document order and the first match wins. A child with a
                // missing attribute, a non-integer id, or no attributes at all throws and is
                // skipped. So is a PREFIXSTARTSWITH value longer than the prefix, which makes
                // Substring throw. Unknown types simply fall through.
                try
                {
                    string type = orderrule.Attributes["type"].Value;
                    type = type.Trim().ToUpper();
                    string val = orderrule.Attributes["value"].Value;
                    val = val.Trim().ToUpper();
                    int ord_comp_id = int.Parse(orderrule.Attributes["component_id"].Value);
                    int ord_dgn_ord = int.Parse(orderrule.Attributes["dgn_order"].Value);

                    if (type == "PREFIX")
                    {
                        if (sheetnum_prefix == val)
                        {
                            component_id = ord_comp_id;
                            dgn_order = ord_dgn_ord;
                            break;
                        }
                        continue;
                    }

                    if (type == "PREFIXSTARTSWITH")
                    {
                        if (sheetnum_prefix.Substring(0, val.Length) == val)
                        {
                            component_id = ord_comp_id;
                            dgn_order = ord_dgn_ord;
                            break;
                        }
                        continue;
                    }

                    if (type == "FILENAME") 
                    {
                        if (BRIVABEX.Helpers.StringHelper.CompareFilename(dgnfilename, val))
                        {
                            component_id = ord_comp_id; 
                            dgn_order = ord_dgn_ord;
                            break;                    
                        }
                        continue;
                    }

                    if (type == "FOLDER")
                    {
                        if (component_folder == val)
                        {
                            component_id = ord_comp_id;
                            dgn_order = ord_dgn_ord;
                            break;
                        }
                        continue;
                    }
                }
                catch {};
            }

            // Example: component_id 3 becomes "03" and dgn_order 12 becomes "012"; values wider
            // than that are not cut.
            sheetset_dgn_order = component_id.ToString("00");
			sheetset_dgn_order += "." + dgn_order.ToString("000");
			sheetset_dgn_order += "." + dgnfilename;
            return sheetset_dgn_order;
        }

        /// <summary>
        /// Evaluates ComponentDefinitions/SheetComponentRules with the same first-match scheme,
        /// plus two types: NONUMBER matches a blank sheet number, and NOPREFIX matches a non-blank
        /// one without a prefix. If the sections or the default are missing, it returns -1 and "".
        /// Otherwise the name comes from GetComponentName.
        /// </summary>
        internal void GetSheetComponentInfo(string sheet_number, string dgn_fullpath,
                                    out int component_id, out string component_name)
        {
            component_id = -1;
            component_name = "";
            //--- Get components of sheet number ---
            try { sheet_number = sheet_number.Trim().ToUpper(); }
            catch { return; }
            
            //--- Get the component rules ---
            System.Xml.XmlNode component_definitions = App.SettingsMetaData.SelectSingleNode("/SheetInfoSettingsMetaData/ComponentDefinitions");
            if (component_definitions == null) return;

            System.Xml.XmlNode component_rules = component_definitions.SelectSingleNode(@"./SheetComponentRules");
            if (component_rules == null) return;

            //--- Get the facts ---
            string sheetnum_prefix = App.SheetInfo.GetSheetNumberPrefix(sheet_number);
            string component_folder = App.SheetInfo.GetComponentFolderName(dgn_fullpath);
            string dgnfilename = System.IO.Path.GetFileName(dgn_fullpath);

            //--- Get the default values ---
            try { component_id = int.Parse(component_rules.Attributes["default_component_id"].Value); }
            catch { return; }

            //--- Evaluate the component rules ---
            foreach (System.Xml.XmlNode compnode in component_rules.ChildNodes)
            {
                try
                {
                    string match_type = compnode.Attributes["type"].Value;
                    match_type = match_type.Trim().ToUpper();

                    string match_value = compnode.Attributes["value"].Value;
                    match_value = match_value.Trim().ToUpper();

                    int match_comp_id = int.Parse(compnode.Attributes["component_id"].Value);
                    
                    //--- If sheet number was omitted ---
                    if (match_type == "NONUMBER")
                    {
                        if (sheet_number.Length <= 0)
                        {
                            component_id = match_comp_id;
                            break;
                        }
                        continue;
                    }

                    //--- If sheet number does not have a prefix ---
                    if (match_type == "NOPREFIX")
                    {
                        if (sheet_number.Length > 0 && sheetnum_prefix.Length <= 0)
                        {
                            component_id = match_comp_id;
                            break;
                        }
                        continue;
                    }
                    
                    //--- If sheet number prefix is a match ---
                    if (match_type == "PREFIX")
                    {
                        if (sheetnum_prefix == match_value)
                        {
                            component_id = match_comp_id;
                            break;
                        }
                        continue;
                    }

                    //--- If sheet number prefix starts with certain characters ---
                    if (match_type == "PREFIXSTARTSWITH")
                    {
                        if (sheetnum_prefix.Substring(0, match_value.Length) == match_value)
                        {
                            component_id = match_comp_id;
                            break;
                        }
                        continue;
                    }

                    //--- If the filename is a match ---
                    if (match_type == "FILENAME") 
                    {
                        if (BRIVABEX.Helpers.StringHelper.CompareFilename(dgnfilename, match_value))
                        {
                            component_id = match_comp_id; 
                            break;                    
                        }
                        continue;
                    }

                    //--- If the folder is a match ---
                    if (match_type == "FOLDER")
                    {
                        if (component_folder == match_value)
                        {
                            component_id = match_comp_id;
                            break;
                        }
                        continue;
                    }
                }
                catch {};
            }

            //--- Get the component name ---
            component_name = GetComponentName(component_id);
        }

        /// <summary>
        /// Looks for override_id among the trimmed entries of App.Settings.ComponentIDs with an
        /// exact, case-sensitive match. It returns the id as an int and the entry at the same index
        /// in ComponentNames, so the two lists must stay parallel. If parsing or the name lookup
        /// fails, the search continues to later entries. No match gives -1 and "".
        /// </summary>
        internal void GetSheetComponentOverrideInfo(string override_id,
                                                out int component_id, out string component_name)
        {
            component_id = -1;
            component_name = "";
            if (override_id.Length <= 0) return;
            
            int index = -1;
            foreach (object item in App.Settings.ComponentIDs)
            {
                index++;
                string current_id = (string)item;
                current_id = current_id.Trim();
                if (override_id == current_id)
                {
                    try
                    {
                        component_id = int.Parse(current_id);
                        component_name = App.Settings.ComponentNames[index].ToString();                   
                        return;
                    }
                    catch {}
                }
            }

            component_id = -1;
            component_name = "";
        }

        /// <summary>
        /// Returns true at once for a design in a STRUCT component folder. Otherwise PLOT_SCALE
        /// from the host must parse as a positive number. Any failure returns false and, if
        /// requested, shows the warning.
        /// </summary>
        internal bool ValidatePlotScale(bool show_error_message)
        {
            bool is_plot_scale_defined = false;

            try
            {
                const string STRUCT_DISCIPLINE_FOLDER = "STRUCT";
                string current_dgn_path = App.SendMessage("GetCurrentDesignFilePath");
                string component_folder = App.SheetInfo.GetComponentFolderName(current_dgn_path);
                component_folder = component_folder.Trim().ToUpper();
                if (component_folder == STRUCT_DISCIPLINE_FOLDER) return true;

                string plot_scale = App.SendMessage("ExpandConfigValue:PLOT_SCALE");
                if (plot_scale.Length <= 0) throw new System.Exception("");

                double double_plot_scale = double.Parse(plot_scale);
                if (double_plot_scale <= 0) throw new System.Exception("");

                is_plot_scale_defined = true;
            }
            catch {}

            if (!is_plot_scale_defined)
            {
                if (show_error_message)
                {
                    string warning_message = "Plot scale is not set.  Unable to place border cells.\n\n";
                    warning_message += "Make sure plot scale is running (mdl load plotscale)\nand that ";
                    warning_message += "plot scale is set for current design (plotscale set).\n\n";
                    App.ShowWarningBox(warning_message);
                }
            }

            return is_plot_scale_defined;
        }

        /// <summary>
        /// Copies the /Response/DgnMetadata element of a host response into its own document. Empty
        /// input, malformed XML or a missing element returns null. App.Logging_LoadingTime is reset
        /// only after that extraction succeeds, and it then collects each LoadingTime child's text,
        /// one per line.
        /// </summary>
        internal System.Xml.XmlDocument LoadDgnMetadataDocument(string response_xml)
        {
            //--- Validate response xml ---
            System.Xml.XmlDocument newdoc = null;
            try
            {      
                if (response_xml.Length > 0)
                {
                    System.Xml.XmlDocument responsedoc = new System.Xml.XmlDocument();
                    responsedoc.XmlResolver = null;
                    responsedoc.LoadXml(response_xml);
                    System.Xml.XmlNode dgnmetadata = responsedoc.SelectSingleNode("/Response/DgnMetadata");
                    newdoc = new System.Xml.XmlDocument();
                    newdoc.XmlResolver = null;
                    newdoc.LoadXml(dgnmetadata.OuterXml);

                    // In debug mode 2 a copy is written to the temp folder; a failed save also
                    // makes the method return null.
                    if (App.DebugMode == 2)
                    {
                        string fullfilepath = App.TempFolderPath + "__dgnmetadata.xml";
                        newdoc.Save(fullfilepath);
                    }

                    //  Get loading time information ---
                    App.Logging_LoadingTime = "";
                    System.Xml.XmlNode loadingtime = responsedoc.SelectSingleNode("/Response/ResponseInfo/LoadingTime");
                    if (loadingtime != null)
                    {
                        foreach (System.Xml.XmlNode node in loadingtime.ChildNodes)
                            App.Logging_LoadingTime += node.InnerText + "\n";
                    }
                }
            }
            catch
            {
                newdoc = null;
            }

            return newdoc;           
        }
    }
}
