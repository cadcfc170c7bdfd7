/*
 * Builds the navigator index XML document held in App.Index, either from an embedded template or
 * from a file on disk, then appends one DgnMetadata node per design file with SheetMetadata nodes
 * beneath it. App.Index.DgnCounter and SheetCounter are shared counters: each load resets them,
 * and each append increments one before writing it as the new node's ref_id. Metadata arrives as
 * XML fragments that are wrapped in a DgnMetadata root to parse. Sheets are stripped from the
 * design-file node and added separately by AppendSheetMetadataNodes, which fills a sheet template
 * through Transform. Most methods swallow exceptions, returning null or leaving partial changes.
 */
using System;
using System.IO;
using System.Xml;
using System.Windows.Forms;

using BRIVABEX.Helpers;
using BRIVABEX.SheetInfo.XmlWrappers.DgnMetadata;
using BRIVABEX.Versioning;

namespace BRIVABEX.SheetInfo.Methods._Index
{
    class Build
    {
        internal Application App;

        internal Build(Application app)
        {
            App = app;
        }

        internal void LoadFromTemplate(string index_type)
        {
            // The counters restart so that the first node appended after a template load gets
            // ref_id 1.
            App.Index.DgnCounter = 0;
            App.Index.SheetCounter = 0;

            string xml = AssemblyHelper.GetEmbeddedResource("BRIVABEX.SheetInfo.XmlTemplates.NavigatorIndex.NavigatorIndex.xml");
            App.Index.IndexXmlDoc = new XmlDocument();
            App.Index.IndexXmlDoc.LoadXml(xml);
            App.Index.IndexType = index_type;
            // The root KeySheetFiles element records the schema version, the running build from
            // VersionInformation and the index type.
            XmlHelper.SetAttributeValue(App.Index.IndexXmlDoc, "KeySheetFiles", "version", "3.0");
            XmlHelper.SetAttributeValue(App.Index.IndexXmlDoc, "KeySheetFiles", "build", VersionInformation.GetFullVersion());
            XmlHelper.SetAttributeValue(App.Index.IndexXmlDoc, "KeySheetFiles", "type", index_type);
        }

        /// <summary>
        /// Loads an existing index and sets DgnCounter to the number of DgnMetadata nodes already
        /// present, so appended files continue the numbering. SheetCounter is likewise set to the
        /// number of SheetMetadata nodes already present.
        /// </summary>
        internal void LoadFromFile(string filepath)
        {
            App.Index.DgnCounter = 0;
            App.Index.SheetCounter = 0;

            App.Index.IndexXmlDoc = new XmlDocument();
            // With no resolver, loading does not fetch external DTDs or entities that the file
            // refers to.
            App.Index.IndexXmlDoc.XmlResolver = null;
            App.Index.IndexXmlDoc.Load(filepath);
            App.Index.IndexFullPath = filepath;

            string xpath = "/KeySheetFiles/DgnMetadata";
            XmlNodeList dgn_nodes = App.Index.IndexXmlDoc.SelectNodes(xpath);
            // Example: a file with five DgnMetadata nodes sets the counter to 5, so the next
            // appended design node gets ref_id 6.
            App.Index.DgnCounter = dgn_nodes.Count;

            XmlNodeList sheet_nodes = App.Index.IndexXmlDoc.SelectNodes("/KeySheetFiles/DgnMetadata/SheetMetadata");
            App.Index.SheetCounter = sheet_nodes.Count;
        }

        /// <summary>
        /// Replaces the children of an existing DgnMetadata node with the fragment's non-sheet
        /// content and stamps its reference files. The node's own attributes, such as ref_id, are
        /// kept because only InnerXml is set. Any exception is swallowed, which can leave the node
        /// replaced but some references unstamped.
        /// </summary>
        internal void UpdateDgnMetadataNode(XmlNode dgn_metadata_node, string dgn_metadata_xml)
        {
            try
            {
                XmlDocument sheets_xml = new XmlDocument();
                // The fragment may hold several top-level elements, and LoadXml needs a single
                // root, so the fragment is wrapped in a DgnMetadata element.
                string xml = "<DgnMetadata>" + dgn_metadata_xml + "</DgnMetadata>";
                sheets_xml.LoadXml(xml);

                // Remove sheets because we are going to insert them after cfg files
                XmlNodeList sheet_nodes = sheets_xml.SelectNodes("/DgnMetadata/SheetMetadata");

                foreach (XmlNode n in sheet_nodes)
                {
                    n.ParentNode.RemoveChild(n);
                }

                // Update the Dgn metadata node
                dgn_metadata_node.InnerXml = sheets_xml.SelectSingleNode("/DgnMetadata").InnerXml;

                // Obtain stamps for the reference files
                XmlNodeList refs = dgn_metadata_node.SelectNodes("./Models/Model/ReferenceFiles/ReferenceFile");

                foreach (XmlNode node_ref in refs)
                {
                    string ref_path = node_ref.InnerText;
                    // Each reference path is resolved against the project folder by
                    // App.GetFileStamp, and the result is added to the ReferenceFile element as a
                    // stamp attribute.
                    string stamp = App.GetFileStamp(App.ProjectFolderPath, ref_path);
                    XmlHelper.AppendAttribute(node_ref, "stamp", stamp);
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Appends a new DgnMetadata node for a design file, numbered from DgnCounter and stamped
        /// with that file's last write time, and returns it, or null on any failure.
        /// </summary>
        internal XmlNode AppendDgnMetadataNode(string dgn_metadata_xml, string dgn_fullpath)
        {
            try
            {
                XmlDocument sheets_xml = new XmlDocument();
                string xml = "<DgnMetadata>" + dgn_metadata_xml + "</DgnMetadata>";
                sheets_xml.LoadXml(xml);

                // Remove sheets because we are going to insert them after cfg files
                XmlNodeList sheet_nodes = sheets_xml.SelectNodes("/DgnMetadata/SheetMetadata");

                foreach (XmlNode n in sheet_nodes)
                {
                    n.ParentNode.RemoveChild(n);
                }

                // Add the DGN metadata node
                XmlNode nav_files = App.Index.IndexXmlDoc.SelectSingleNode("/KeySheetFiles");
                XmlNode dgn_metadata_node = XmlHelper.CreateChildNode(nav_files, "DgnMetadata");
                // The counter is bumped as soon as the node exists, so a failure later in this
                // method still uses up the id and leaves the partly built node in the index.
                App.Index.DgnCounter += 1;
                XmlHelper.AppendAttribute(dgn_metadata_node, "ref_id", App.Index.DgnCounter.ToString());

                // Append a date stamp
                string stamp = File.GetLastWriteTimeUtc(dgn_fullpath).ToFileTimeUtc().ToString();
                // The stamp is the design file's last write time in UTC, written as a decimal
                // Windows file-time count of 100-nanosecond ticks.
                XmlHelper.AppendAttribute(dgn_metadata_node, "stamp", stamp);

                // Setting InnerXml replaces only the children, so the ref_id and stamp attributes
                // set above survive.
                dgn_metadata_node.InnerXml = sheets_xml.SelectSingleNode("/DgnMetadata").InnerXml;

                // Obtain stamps for the reference files
                XmlNodeList refs = dgn_metadata_node.SelectNodes("./Models/Model/ReferenceFiles/ReferenceFile");

                foreach (XmlNode node_ref in refs)
                {
                    string ref_path = node_ref.InnerText;
                    stamp = App.GetFileStamp(App.ProjectFolderPath, ref_path);
                    XmlHelper.AppendAttribute(node_ref, "stamp", stamp);
                }

                return dgn_metadata_node;
            }
            catch
            {
            }
            return null;
        }

        /// <summary>
        /// Adds a placeholder DgnMetadata node that holds only a FileLocation with the project root
        /// and the given relative path, plus an empty stamp attribute, and returns it, or null on
        /// failure.
        /// </summary>
        internal XmlNode AppendBlankDgnMetadataNode(string dgn_relative_path)
        {
            try
            {
                XmlNode nav_files = App.Index.IndexXmlDoc.SelectSingleNode("/KeySheetFiles");
                XmlNode dgn_node = XmlHelper.CreateChildNode(nav_files, "DgnMetadata");
                App.Index.DgnCounter += 1;
                XmlHelper.AppendAttribute(dgn_node, "ref_id", App.Index.DgnCounter.ToString());
                XmlHelper.AppendAttribute(dgn_node, "stamp", "");
                XmlNode file_loc = XmlHelper.CreateChildNode(dgn_node, "FileLocation");

                XmlNode root_node = XmlHelper.CreateChildNode(file_loc, "ProjectRoot");
                root_node.InnerText = App.ProjectFolderPath;
                XmlNode path_node = XmlHelper.CreateChildNode(file_loc, "FilePath");
                path_node.InnerText = dgn_relative_path;

                return dgn_node;
            }
            catch
            {
            }
            return null;
        }

        /// <summary>
        /// Copies a DgnMetadata node, possibly from another XmlDocument, into this index. The
        /// content travels as an InnerXml string, so it is reparsed into this document rather than
        /// moved. The copy gets a fresh ref_id, and stamp is the only attribute carried over from
        /// the source.
        /// </summary>
        internal XmlNode AppendDgnMetadataNode(XmlNode dgn_node)
        {
            try
            {
                // Add the DGN metadata node
                XmlNode nav_files = App.Index.IndexXmlDoc.SelectSingleNode("/KeySheetFiles");
                XmlNode new_dgn_node = XmlHelper.CreateChildNode(nav_files, "DgnMetadata");
                App.Index.DgnCounter += 1;
                XmlHelper.AppendAttribute(new_dgn_node, "ref_id", App.Index.DgnCounter.ToString());

                // Copy stamp
                string stamp = XmlHelper.GetAttributeValue(dgn_node, "stamp");
                XmlHelper.AppendAttribute(new_dgn_node, "stamp", stamp);

                new_dgn_node.InnerXml = dgn_node.InnerXml;

                return new_dgn_node;
            }
            catch
            {
            }
            return null;
        }

        /// <summary>
        /// Appends one SheetMetadata node under parent_dgn_node for each non-obsolete sheet in the
        /// fragment, giving each the next SheetCounter ref_id and the template's child layout
        /// before Transform fills it in. An exception stops the loop but keeps the sheets already
        /// appended.
        /// </summary>
        internal void AppendSheetMetadataNodes(XmlNode parent_dgn_node, string dgn_metadata_xml)
        {
            try
            {
                XmlDocument sheets_xml = new XmlDocument();
                string xml = "<DgnMetadata>" + dgn_metadata_xml + "</DgnMetadata>";
                sheets_xml.LoadXml(xml);

                // Obtain sheet node template
                xml = AssemblyHelper.GetEmbeddedResource("BRIVABEX.SheetInfo.XmlTemplates.NavigatorIndex.SheetNodeVersion03.xml");
                // The template is parsed once per call, and its children are copied into every new
                // sheet node.
                XmlDocument template_doc = new XmlDocument();
                template_doc.LoadXml(xml);

                // Append sheet metadata nodes only for sheets that are not obsolete
                XmlNodeList sheet_nodes = sheets_xml.SelectNodes("/DgnMetadata/SheetMetadata");

                foreach (XmlNode current_sheet_node in sheet_nodes)
                {
                    SheetNodeWrapper wrapper = new SheetNodeWrapper(App, current_sheet_node);

                    if (wrapper.GetObsolete() == false)
                    {
                        XmlNode sheet_node = XmlHelper.CreateChildNode(parent_dgn_node, "SheetMetadata");
                        App.Index.SheetCounter += 1;
                        XmlHelper.AppendAttribute(sheet_node, "ref_id", App.Index.SheetCounter.ToString());

                        string model_name = wrapper.GetModelName();

                        if (model_name.Length > 0)
                        {
                            XmlHelper.AppendAttribute(sheet_node, "model", model_name);
                        }

                        // Transform looks up template children such as Plot and SheetComponent
                        // directly, so the template must supply every one of them.
                        sheet_node.InnerXml = template_doc.SelectSingleNode("/SheetMetadata").InnerXml;

                        // Transform XML into compacted format
                        Transform(sheet_node, current_sheet_node);
                    }
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Records a design file that could not be opened as a DgnMetadata node marked
        /// error="true", holding the full path and a fixed message; it uses up a ref_id like a
        /// normal node.
        /// </summary>
        internal XmlNode AppendDgnMetadataErrorNode(string designfile_fullpath)
        {
            try
            {
                // Add the DGN error node
                XmlNode nav_files = App.Index.IndexXmlDoc.SelectSingleNode("/KeySheetFiles");
                XmlNode error_node = XmlHelper.CreateChildNode(nav_files, "DgnMetadata");
                App.Index.DgnCounter += 1;
                XmlHelper.AppendAttribute(error_node, "ref_id", App.Index.DgnCounter.ToString());
                XmlHelper.AppendAttribute(error_node, "error", "true");

                XmlNode child_node = XmlHelper.CreateChildNode(error_node, "FullFilePath");
                child_node.InnerText = designfile_fullpath;

                child_node = XmlHelper.CreateChildNode(error_node, "Error");
                child_node.InnerText = "SheetInfo was unable to open the design file, because there was no response from MicroStation.  The indexing process was aborted, so this index file is incomplete.";

                return error_node;
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// Fills a template-shaped sheet_node from the source sheet through SheetNodeWrapper
        /// getters. It turns booleans into yes/no text, splits the sheet number into attributes,
        /// chooses the sheet component and defaults the description from the design file name. It
        /// has no catch, so a missing template child or source element throws to the caller, which
        /// in AppendSheetMetadataNodes ends the sheet loop.
        /// </summary>
        internal void Transform(XmlNode sheet_node, XmlNode source_sheet_node)
        {
            SheetNodeWrapper wrapper = new SheetNodeWrapper(App, source_sheet_node);

            // Plot flag attribute has changed from an attribute to a boolean text node
            if (wrapper.GetPlot() == true)
            {
                sheet_node.SelectSingleNode("./Plot").InnerText = "yes";
            }
            else
            {
                sheet_node.SelectSingleNode("./Plot").InnerText = "no";
            }

            if (wrapper.GetObsolete() == true)
            {
                sheet_node.SelectSingleNode("./Obsolete").InnerText = "yes";
            }
            else
            {
                sheet_node.SelectSingleNode("./Obsolete").InnerText = "no";
            }

            sheet_node.SelectSingleNode("./PrintStyle").InnerText = wrapper.GetPrintStyle();
            sheet_node.SelectSingleNode("./DigitalSignature").InnerText = wrapper.GetDigitalSignature();

            sheet_node.SelectSingleNode("./County1").InnerText = wrapper.GetCounty1();
            sheet_node.SelectSingleNode("./County2").InnerText = wrapper.GetCounty2();

            sheet_node.SelectSingleNode("./FPI1").InnerText = wrapper.GetFPI1();
            sheet_node.SelectSingleNode("./FPI2").InnerText = wrapper.GetFPI2();

            // Sheet number parsing
            string sheet_number = wrapper.GetSheetNumber1();
            string sheet_prefix = "";
            string sheet_number2 = "";
            string sheet_suffix = "";
            sheet_node.SelectSingleNode("./SheetNumber").InnerText = sheet_number;
            // The full number stays as the element text, while GetSheetNumberSegments splits it
            // into prefix, number and suffix, which are written as attributes of SheetNumber.
            App.SheetInfo.GetSheetNumberSegments(sheet_number, out sheet_prefix, out sheet_number2, out sheet_suffix);
            XmlHelper.SetAttributeValue(sheet_node, "./SheetNumber", "prefix", sheet_prefix);
            XmlHelper.SetAttributeValue(sheet_node, "./SheetNumber", "number", sheet_number2);
            XmlHelper.SetAttributeValue(sheet_node, "./SheetNumber", "suffix", sheet_suffix);

            sheet_node.SelectSingleNode("./SheetRevision").InnerText = wrapper.GetSheetRevision();
            sheet_node.SelectSingleNode("./StateRoadNumber").InnerText = wrapper.GetRoadNumber1();

            sheet_node.SelectSingleNode("./SheetType").InnerText = wrapper.GetSheetType();

            // Determine sheet component prefix
            string project_folder_path = source_sheet_node.ParentNode.SelectSingleNode("./FileLocation/FilePath").InnerText;
            // FilePath and FileName are read from the source sheet's parent, the wrapping
            // DgnMetadata, so the fragment must carry a FileLocation beside its sheets;
            // project_folder_path holds the FilePath text.
            string design_file_name = source_sheet_node.ParentNode.SelectSingleNode("./FileLocation/FileName").InnerText;
            // The FilePath is made absolute against App.ProjectFolderPath for the component lookup
            // below.
            string decode_100_file_path = App.GetAbsolutePath(App.ProjectFolderPath, project_folder_path);
            int component_seq = 0;
            string component_prefix = "";
            bool override_specified = false;

            // Check for a component prefix override
            string str_override = wrapper.GetComponentOverride();
            str_override = str_override.Trim();
            if (str_override.Length > 0)
            {
                App.SheetInfo.GetSheetComponentOverrideInfo(str_override, out component_seq, out component_prefix);

                // An override counts only when the parsed sequence is zero or more; a negative
                // sequence falls through to the normal lookup.
                if (component_seq >= 0)
                {
                    override_specified = true;
                }
            }

            if (override_specified == false)
            {
                component_seq = 0;
                // Without a valid override, the sequence and prefix come from the first sheet
                // number and the absolute design-file path.
                App.SheetInfo.GetSheetComponentInfo(wrapper.GetSheetNumber1(),
                                                    decode_100_file_path, out component_seq, out component_prefix);
            }

            XmlNode at_node = sheet_node.SelectSingleNode("./SheetComponent");
            // The template must already define the sequence and override attributes; override is
            // written with bool.ToString, so it reads "True" or "False".
            at_node.Attributes["sequence"].Value = component_seq.ToString();
            at_node.Attributes["override"].Value = override_specified.ToString();
            at_node.InnerText = component_prefix;

            // Determine sheet description

            string at_description = wrapper.GetSheetDescription1();
            string at_description2 = wrapper.GetSheetDescription2();
            string at_description_total = wrapper.GetSheetDescriptionComplete();

            at_description_total = at_description_total.Trim();

            // Only a blank complete description is replaced, and only for file names starting with
            // KEY, COVER or RWCOVR. Each maps to "KEY SHEET" with an empty second line, so
            // "key01.dgn" becomes "KEY SHEET", while other names keep the wrapper's values.
            if (at_description_total.Length <= 0)
            {
                // The name is uppercased so the prefix tests ignore case; each test checks the
                // length first so Substring cannot throw on a short name.
                design_file_name = design_file_name.ToUpper();

                // Key sheet and Right-of-way covers are special cases
                if (design_file_name.Length >= 3)
                {
                    if (design_file_name.Substring(0, 3) == "KEY")
                    {
                        at_description = "KEY SHEET";
                        at_description2 = "";
                        at_description_total = at_description;
                    }
                }
                if (design_file_name.Length >= 5)
                {
                    if (design_file_name.Substring(0, 5) == "COVER")
                    {
                        at_description = "KEY SHEET";
                        at_description2 = "";
                        at_description_total = at_description;
                    }
                }
                if (design_file_name.Length >= 6)
                {
                    if (design_file_name.Substring(0, 6) == "RWCOVR")
                    {
                        at_description = "KEY SHEET";
                        at_description2 = "";
                        at_description_total = at_description;
                    }
                }
            }

            at_node = sheet_node.SelectSingleNode("./SheetDescription");
            at_node.Attributes["line1"].Value = at_description;
            at_node.Attributes["line2"].Value = at_description2;
            at_node.InnerText = at_description_total;

            at_node = sheet_node.SelectSingleNode("./ProjectDescription");
            at_node.Attributes["line1"].Value = wrapper.GetProjectDescription1();
            at_node.Attributes["line2"].Value = wrapper.GetProjectDescription2();
            at_node.InnerText = wrapper.GetProjectDescriptionComplete();

            // The Shape children under SheetLocation are replaced with the content of the
            // wrapper's PlotCoordinates and StatePlaneCoordinates elements; a missing source
            // element throws here.
            at_node = wrapper.SheetNode.SelectSingleNode("./PlotCoordinates");
            sheet_node.SelectSingleNode("./SheetLocation/Plot/Shape").InnerXml = at_node.InnerXml;

            at_node = wrapper.SheetNode.SelectSingleNode("./StatePlaneCoordinates");
            sheet_node.SelectSingleNode("./SheetLocation/StatePlane/Shape").InnerXml = at_node.InnerXml;
        }
    }
}
