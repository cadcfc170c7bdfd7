/*
 * Builds and extends the navigator index XML document held on App.Index. It also keeps that
 * index's DgnCounter and SheetCounter, which number new ref_id attributes. One of the two Load
 * methods must run first, because every append looks up the KeySheetFiles root of IndexXmlDoc.
 * DGN-level nodes come from an XML fragment, a blank placeholder, an error record or a copy of
 * another index's node, and each takes the next DgnCounter value. Sheet nodes are built from an
 * embedded template, filled by Transform and numbered from SheetCounter. Most methods swallow
 * exceptions, so a failed append shows up only as a null result or a missing node.
 */
using System;
using System.Xml;
using BRIVABEX.Extensions;
using BRIVABEX.Methods;
using BRIVABEX.Versioning;
using BRIVABEX.Helpers;
using BRIVABEX.SheetInfo.XmlWrappers.DgnMetadata;

namespace BRIVABEX.SheetInfo.Methods._Index
{
    internal class Build
    {
        internal Application App;

        internal Build(Application app)
        {
            App = app;
        }

        /// <summary>
        /// Starts a fresh, empty index of the given type. Counters restart at zero, so the first
        /// DGN and the first sheet appended both get ref_id "1".
        /// </summary>
        internal void LoadFromTemplate(string index_type)
        {
            App.Index.DgnCounter = 0;
            App.Index.SheetCounter = 0;
            string template = AssemblyHelper.GetEmbeddedResource("BRIVABEX.SheetInfo.XmlTemplates.NavigatorIndex.NavigatorIndex.xml");
            App.Index.IndexXmlDoc = new XmlDocument();
            App.Index.IndexXmlDoc.LoadXml(template);
            App.Index.IndexType = index_type;
            // Stamps the root with the index format version, the running build and the index type.
            XmlHelper.SetAttributeValue(App.Index.IndexXmlDoc, "KeySheetFiles", "version", "3.0");
            XmlHelper.SetAttributeValue(App.Index.IndexXmlDoc, "KeySheetFiles", "build", VersionInformation.FullVersion);
            XmlHelper.SetAttributeValue(App.Index.IndexXmlDoc, "KeySheetFiles", "type", index_type);
        }

        /// <summary>
        /// Replaces the current index with a saved file. Load throws on a missing or malformed
        /// file, and that is not caught here, so the caller sees the exception after IndexXmlDoc
        /// has already been reset to an empty document.
        /// </summary>
        internal void LoadFromFile(string filepath)
        {
            App.Index.DgnCounter = 0;
            App.Index.SheetCounter = 0;
            App.Index.IndexXmlDoc = new XmlDocument();
            App.Index.IndexXmlDoc.Load(filepath);
            App.Index.IndexFullPath = filepath;
            string xpath = "/KeySheetFiles/DgnMetadata";
            XmlNodeList node_list = App.Index.IndexXmlDoc.SelectNodes(xpath);
            // DgnCounter and SheetCounter continue from the number of existing DgnMetadata and
            // SheetMetadata nodes, so new ref_ids follow on only if the loaded ids run 1..n.
            App.Index.DgnCounter = node_list.Count;
            App.Index.SheetCounter = App.Index.IndexXmlDoc.SelectNodes("/KeySheetFiles/DgnMetadata/SheetMetadata").Count;
        }

        /// <summary>
        /// Refreshes an existing DGN node in place from a new metadata fragment.
        /// </summary>
        internal void UpdateDgnMetadataNode(XmlNode dgn_metadata_node, string dgn_metadata_xml)
        {
            try
            {
                XmlDocument tempDoc = new XmlDocument();
                // The fragment can hold several sibling elements. Wrapping them in one DgnMetadata
                // element makes it parse as a single document.
                string temp = "<DgnMetadata>" + dgn_metadata_xml + "</DgnMetadata>";
                tempDoc.LoadXml(temp);
                XmlNodeList node_list = tempDoc.SelectNodes("/DgnMetadata/SheetMetadata");
                foreach (XmlNode node1 in node_list)
                {
                    // Sheet entries are stripped, so only file-level metadata replaces the node's
                    // children. AppendSheetMetadataNodes reads sheets from the same kind of
                    // fragment.
                    node1.ParentNode.RemoveChild(node1);
                }
                // Setting InnerXml replaces only the children, so attributes such as ref_id and
                // stamp on the existing node are kept.
                dgn_metadata_node.InnerXml = tempDoc.SelectSingleNode("/DgnMetadata").InnerXml;

                XmlNodeList node_list2 = dgn_metadata_node.SelectNodes("./Models/Model/ReferenceFiles/ReferenceFile");
                foreach (XmlNode node in node_list2)
                {
                    // Each reference file path is taken as relative to the project folder. The
                    // stamp recorded for it comes from App.GetFileStamp.
                    string relative_path = node.InnerText;
                    string stamp = App.GetFileStamp(App.ProjectFolderPath, relative_path);
                    XmlHelper.AppendAttribute(node, "stamp", stamp);
                }
            }
            catch { }
        }

        /// <summary>
        /// Adds a new DGN node built from a metadata fragment. It returns the node, or null if
        /// anything fails.
        /// </summary>
        internal XmlNode AppendDgnMetadataNode(string dgn_metadata_xml, string dgn_fullpath)
        {
            try
            {
                XmlDocument tempDoc = new XmlDocument();
                string temp = "<DgnMetadata>" + dgn_metadata_xml + "</DgnMetadata>";
                tempDoc.LoadXml(temp);
                XmlNodeList node_list = tempDoc.SelectNodes("/DgnMetadata/SheetMetadata");
                foreach (XmlNode node1 in node_list)
                {
                    node1.ParentNode.RemoveChild(node1);
                }
                XmlNode index_root = App.Index.IndexXmlDoc.SelectSingleNode("/KeySheetFiles");
                XmlNode dgn_metadata_node = XmlHelper.CreateChildNode(index_root, "DgnMetadata");
                // The counter is advanced before use. For example, after LoadFromFile finds four
                // DgnMetadata nodes, this node gets ref_id "5".
                App.Index.DgnCounter++;
                XmlHelper.AppendAttribute(dgn_metadata_node, "ref_id", App.Index.DgnCounter.ToString());
                // The stamp is the file's last write time as a UTC FILETIME count. For a path that
                // does not exist, .NET reports 1 January 1601 UTC, which gives "0".
                string file_date = System.IO.File.GetLastWriteTimeUtc(dgn_fullpath).ToFileTimeUtc().ToString();
                XmlHelper.AppendAttribute(dgn_metadata_node, "stamp", file_date);
                // Only the children are replaced here, so the ref_id and stamp attributes just
                // added stay on the node.
                dgn_metadata_node.InnerXml = tempDoc.SelectSingleNode("/DgnMetadata").InnerXml;

                XmlNodeList node_list2 = dgn_metadata_node.SelectNodes("./Models/Model/ReferenceFiles/ReferenceFile");
                foreach (XmlNode node in node_list2)
                {
                    string relative_path = node.InnerText;
                    string stamp = App.GetFileStamp(App.ProjectFolderPath, relative_path);
                    XmlHelper.AppendAttribute(node, "stamp", stamp);
                }
                return dgn_metadata_node;
            }
            catch { }
            return null;
        }

        /// <summary>
        /// Adds a placeholder DGN node holding only the project root and the relative path. It has
        /// no Models section, so no reference files get stamps.
        /// </summary>
        internal XmlNode AppendBlankDgnMetadataNode(string dgn_relative_path)
        {
            try
            {
                XmlNode index_root = App.Index.IndexXmlDoc.SelectSingleNode("/KeySheetFiles");
                XmlNode dgn_metadata_node = XmlHelper.CreateChildNode(index_root, "DgnMetadata");
                App.Index.DgnCounter++;
                XmlHelper.AppendAttribute(dgn_metadata_node, "ref_id", App.Index.DgnCounter.ToString());
                XmlHelper.AppendAttribute(dgn_metadata_node, "stamp", "");

                XmlNode file_location_node = XmlHelper.CreateChildNode(dgn_metadata_node, "FileLocation");
                XmlNode project_root_node = XmlHelper.CreateChildNode(file_location_node, "ProjectRoot");
                project_root_node.InnerText = App.ProjectFolderPath;
                XmlNode file_path_node = XmlHelper.CreateChildNode(file_location_node, "FilePath");
                file_path_node.InnerText = dgn_relative_path;
                return dgn_metadata_node;
            }
            catch { }
            return null;
        }

        /// <summary>
        /// Copies a DGN node from another document under a new ref_id from this index's counter.
        /// The source node's stamp attribute is carried over.
        /// </summary>
        internal XmlNode AppendDgnMetadataNode(XmlNode dgn_node)
        {
            try
            {
                XmlNode index_root = App.Index.IndexXmlDoc.SelectSingleNode("/KeySheetFiles");
                XmlNode dgn_metadata_node = XmlHelper.CreateChildNode(index_root, "DgnMetadata");
                App.Index.DgnCounter++;
                XmlHelper.AppendAttribute(dgn_metadata_node, "ref_id", App.Index.DgnCounter.ToString());

                string tempDate = XmlHelper.GetAttributeValue(dgn_node, "stamp");
                XmlHelper.AppendAttribute(dgn_metadata_node, "stamp", tempDate);

                // The whole inner XML is copied, including any SheetMetadata children the source
                // node has.
                dgn_metadata_node.InnerXml = dgn_node.InnerXml;
                return dgn_metadata_node;
            }
            catch { }
            return null;
        }

        /// <summary>
        /// Adds one SheetMetadata child under parent_dgn_node for each sheet in the fragment that
        /// is not obsolete. Obsolete sheets are skipped and do not use up a ref_id.
        /// </summary>
        internal void AppendSheetMetadataNodes(XmlNode parent_dgn_node, string dgn_metadata_xml)
        {
            try
            {
                XmlDocument tempDoc = new XmlDocument();
                string temp = "<DgnMetadata>" + dgn_metadata_xml + "</DgnMetadata>";
                tempDoc.LoadXml(temp);
                // The template is parsed once per call, and its inner XML is reused for every
                // sheet added.
                string template = AssemblyHelper.GetEmbeddedResource("BRIVABEX.SheetInfo.XmlTemplates.NavigatorIndex.SheetNodeVersion03.xml");
                XmlDocument tempNode = new XmlDocument();
                tempNode.LoadXml(template);
                XmlNodeList node_list = tempDoc.SelectNodes("/DgnMetadata/SheetMetadata");
                foreach (XmlNode node1 in node_list)
                {
                    SheetNodeWrapper source_sheet_node = new SheetNodeWrapper(App, node1);
                    if (!source_sheet_node.GetObsolete())
                    {
                        XmlNode dgn_metadata_node = XmlHelper.CreateChildNode(parent_dgn_node, "SheetMetadata");
                        App.Index.SheetCounter++;
                        XmlHelper.AppendAttribute(dgn_metadata_node, "ref_id", App.Index.SheetCounter.ToString());
                        string model_name = source_sheet_node.GetModelName();
                        if (model_name.Length > 0)
                        {
                            // The model attribute is written only when the source sheet names a
                            // model.
                            XmlHelper.AppendAttribute(dgn_metadata_node, "model", model_name);
                        }
                        // The template supplies the child elements Transform expects. The ref_id
                        // and model attributes set above survive because only the children are
                        // replaced.
                        dgn_metadata_node.InnerXml = tempNode.SelectSingleNode("/SheetMetadata").InnerXml;
                        // Transform throws if the wrapper element around the fragment has no
                        // FileLocation FilePath or FileName. Any exception stops the loop, so
                        // sheets added earlier stay and later ones are not added.
                        this.Transform(dgn_metadata_node, node1);
                    }
                }
            }
            catch { }
        }

        /// <summary>
        /// Records a design file that could not be opened. The node carries error="true", the full
        /// path and a fixed message, but no stamp attribute.
        /// </summary>
        internal XmlNode AppendDgnMetadataErrorNode(string designfile_fullpath)
        {
            try
            {
                XmlNode index_root = App.Index.IndexXmlDoc.SelectSingleNode("/KeySheetFiles");
                XmlNode dgn_metadata_node = XmlHelper.CreateChildNode(index_root, "DgnMetadata");
                App.Index.DgnCounter++;
                XmlHelper.AppendAttribute(dgn_metadata_node, "ref_id", App.Index.DgnCounter.ToString());
                XmlHelper.AppendAttribute(dgn_metadata_node, "error", "true");

                XmlNode child_node = XmlHelper.CreateChildNode(dgn_metadata_node, "FullFilePath");
                child_node.InnerText = designfile_fullpath;
                child_node = XmlHelper.CreateChildNode(dgn_metadata_node, "Error");
                child_node.InnerText = "SheetInfo was unable to open the design file, because there was no response from MicroStation.  The indexing process was aborted, so this index file is incomplete.";
                return dgn_metadata_node;
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// Fills a template-based sheet node from a source SheetMetadata node. Every target element
        /// named below must already exist, which the SheetNodeVersion03 template provides. A
        /// missing element throws NullReferenceException, which is not caught here.
        /// </summary>
        internal void Transform(XmlNode sheet_node, XmlNode source_sheet_node)
        {
            SheetNodeWrapper source_sheet = new SheetNodeWrapper(App, source_sheet_node);
            bool plot_flag = source_sheet.GetPlot();
            if (plot_flag)
            {
                // Written in lower case. GetSheetPlotFlag in Revisions compares
                // case-insensitively, so the value reads back as plotted.
                sheet_node.SelectSingleNode("./Plot").InnerText = "yes";
            }
            else
            {
                sheet_node.SelectSingleNode("./Plot").InnerText = "no";
            }

            bool obsolete_flag = source_sheet.GetObsolete();
            if (obsolete_flag)
            {
                sheet_node.SelectSingleNode("./Obsolete").InnerText = "yes";
            }
            else
            {
                sheet_node.SelectSingleNode("./Obsolete").InnerText = "no";
            }

            sheet_node.SelectSingleNode("./DigitalSignature").InnerText = source_sheet.GetDigitalSignature();
            sheet_node.SelectSingleNode("./County1").InnerText = source_sheet.GetCounty1();
            sheet_node.SelectSingleNode("./County2").InnerText = source_sheet.GetCounty2();
            sheet_node.SelectSingleNode("./FPI1").InnerText = source_sheet.GetFPI1();
            sheet_node.SelectSingleNode("./FPI2").InnerText = source_sheet.GetFPI2();

            string sheetnumber1 = source_sheet.GetSheetNumber1();
            string sheetnumber_prefix = "";
            string sheetnumber_number = "";
            string sheetnumber_suffix = "";
            sheet_node.SelectSingleNode("./SheetNumber").InnerText = sheetnumber1;
            // The sheet number is stored whole as text and also split into prefix, number and
            // suffix attributes by the application's segment parser.
            App.SheetInfo.GetSheetNumberSegments(sheetnumber1, out sheetnumber_prefix, out sheetnumber_number, out sheetnumber_suffix);
            XmlHelper.SetAttributeValue(sheet_node, "./SheetNumber", "prefix", sheetnumber_prefix);
            XmlHelper.SetAttributeValue(sheet_node, "./SheetNumber", "number", sheetnumber_number);
            XmlHelper.SetAttributeValue(sheet_node, "./SheetNumber", "suffix", sheetnumber_suffix);

            sheet_node.SelectSingleNode("./SheetRevision").InnerText = source_sheet.GetSheetRevision();
            sheet_node.SelectSingleNode("./StateRoadNumber").InnerText = source_sheet.GetRoadNumber1();
            sheet_node.SelectSingleNode("./SheetType").InnerText = source_sheet.GetSheetType();

            // The design file location is read from the source sheet's parent element, the
            // DgnMetadata wrapper, not from the sheet itself.
            string relative_path = source_sheet_node.ParentNode.SelectSingleNode("./FileLocation/FilePath").InnerText;
            string design_file_name = source_sheet_node.ParentNode.SelectSingleNode("./FileLocation/FileName").InnerText;
            string design_file_fullpath = App.GetAbsolutePath(App.ProjectFolderPath, relative_path);

            int sheet_component_value = 0;
            string sheet_component_name = "";
            bool component_override = false;

            string component_override_string = source_sheet.GetComponentOverride();
            component_override_string = component_override_string.Trim();
            // A blank override string leaves component_override false, and so does one whose
            // parsed value is negative. Either way the component is worked out from the sheet
            // number and the design file path.
            if (component_override_string.Length > 0)
            {
                App.SheetInfo.GetSheetComponentOverrideInfo(component_override_string, out sheet_component_value, out sheet_component_name);
                if (sheet_component_value >= 0)
                {
                    component_override = true;
                }
            }

            if (!component_override)
            {
                sheet_component_value = 0;
                App.SheetInfo.GetSheetComponentInfo(source_sheet.GetSheetNumber1(),
                                                    design_file_fullpath,
                                                    out sheet_component_value,
                                                    out sheet_component_name);
            }
            XmlNode sheetNode = sheet_node.SelectSingleNode("./SheetComponent");
            sheetNode.Attributes["sequence"].Value = sheet_component_value.ToString();
            // bool.ToString writes "True" or "False" with a capital letter, unlike the lower-case
            // yes/no used for Plot and Obsolete.
            sheetNode.Attributes["override"].Value = component_override.ToString();
            sheetNode.InnerText = sheet_component_name;

            string sheet_description_line1 = source_sheet.GetSheetDescription1();
            string sheet_description_line2 = source_sheet.GetSheetDescription2();
            string sheet_description_complete = source_sheet.GetSheetDescriptionComplete();
            sheet_description_complete = sheet_description_complete.Trim();
            // The file-name fallback applies only when the complete description is blank after
            // trimming. Otherwise line1 and line2 are kept as the source gives them.
            if (sheet_description_complete.Length <= 0)
            {
                design_file_name = design_file_name.ToUpper();
                // The length checks keep Substring from throwing on short names. For example,
                // "cover01.dgn" upper-cases to "COVER01.DGN" and matches COVER, so all three
                // description values become "KEY SHEET" and an empty second line.
                if (design_file_name.Length >= 3)
                {
                    if (design_file_name.Substring(0, 3) == "KEY")
                    {
                        sheet_description_line1 = "KEY SHEET";
                        sheet_description_line2 = "";
                        sheet_description_complete = sheet_description_line1;
                    }
                }
                if (design_file_name.Length >= 5)
                {
                    if (design_file_name.Substring(0, 5) == "COVER")
                    {
                        sheet_description_line1 = "KEY SHEET";
                        sheet_description_line2 = "";
                        sheet_description_complete = sheet_description_line1;
                    }
                }
                if (design_file_name.Length >= 6)
                {
                    if (design_file_name.Substring(0, 6) == "RWCOVR")
                    {
                        sheet_description_line1 = "KEY SHEET";
                        sheet_description_line2 = "";
                        sheet_description_complete = sheet_description_line1;
                    }
                }
            }

            sheetNode = sheet_node.SelectSingleNode("./SheetDescription");
            sheetNode.Attributes["line1"].Value = sheet_description_line1;
            sheetNode.Attributes["line2"].Value = sheet_description_line2;
            sheetNode.InnerText = sheet_description_complete;

            sheetNode = sheet_node.SelectSingleNode("./ProjectDescription");
            sheetNode.Attributes["line1"].Value = source_sheet.GetProjectDescription1();
            sheetNode.Attributes["line2"].Value = source_sheet.GetProjectDescription2();
            sheetNode.InnerText = source_sheet.GetProjectDescriptionComplete();

            // Plot and state plane outlines are copied as raw inner XML into the matching Shape
            // elements under SheetLocation.
            sheetNode = source_sheet.SheetNode.SelectSingleNode("./PlotCoordinates");
            sheet_node.SelectSingleNode("./SheetLocation/Plot/Shape").InnerXml = sheetNode.InnerXml;

            sheetNode = source_sheet.SheetNode.SelectSingleNode("./StatePlaneCoordinates");
            sheet_node.SelectSingleNode("./SheetLocation/StatePlane/Shape").InnerXml = sheetNode.InnerXml;
        }
    }
}
