/*
 * Holds one batch settings XML document and the path it came from, and reads and writes its values
 * by section. A blank document comes from the embedded template. A document from disk is first
 * upgraded in place from older layouts: it drops MicroStation/Version, adds
 * DesignFiles/ExcludeFolders, and renames Commands to Operations and Operation to Processing. It
 * is then checked against the template's element and attribute structure before it becomes Doc.
 * Getters turn a section and element name into an absolute XPath and return trimmed text, or ""
 * when missing; setters change only elements that already exist.
 */
using System;
using System.IO;
using System.Xml;
using Bentley.Interop.MicroStationDGN;
using System.Windows.Forms;
using BRIVABEX.Helpers;

namespace BRIVABEX.App.Xml
{
	internal class BatchSettingsDocumentWrapper
	{
		/// <summary>
		/// Supplies AssemblyFolderPath to GetMdlPath and SettingsDocument to ValidateData.
		/// </summary>
		internal Application App;

		internal BatchSettingsDocumentWrapper(Application app)
		{
			App = app;
		}


		/// <summary>
		/// Null after Clear, and after a file load that failed at any stage; every accessor reads
		/// or writes this document.
		/// </summary>
		internal XmlDocument Doc;
		/// <summary>
		/// Source file of Doc; "" for a template document or after Clear. GetBatchName derives the
		/// batch name from it.
		/// </summary>
		internal string DocPath = "";

		internal void Clear()
		{
			Doc = null;
			DocPath = "";
		}
		/// <summary>
		/// Doc is assigned before parsing, so if the template fails to parse the message is shown
		/// and Doc is left as an empty document rather than null.
		/// </summary>
		internal void LoadDocument()
		{
			string xml = AssemblyHelper.GetEmbeddedResource("BRIVABEX.App.Xml.BatchSettingsDocument.xml");
			try
			{
				DocPath = "";
				Doc = new XmlDocument();
				Doc.LoadXml(xml);
			}
			catch (Exception exc) { MessageBox.Show(exc.Message); }
		}

		internal void LoadDocument(string filename)
		{
			// Both are reset first so a failed load leaves no earlier document behind; DocPath is
			// set only once validation has passed.
			Doc = null;
			DocPath = "";
			XmlDocument doc = new XmlDocument();
			// With no resolver, external DTDs and entities referenced by the file are not fetched.
			doc.XmlResolver = null;
			try { doc.Load(filename); }
			catch (Exception exc) { throw new Exception("Unable to load settings document: " + filename + "\n\n" + exc.Message); }

			// The upgrades run before validation so that a file using older element names is not
			// rejected by the template check.
			LoadMicroStationNode(doc);
			LoadDesignFilesNode(doc);
			LoadOperationsNode(doc);
			LoadProcessingNode(doc);
			//finally LoadDocument, which will validate
			LoadDocument(doc);
			DocPath = filename;
		}
		/// <summary>
		/// Each upgrade step is a no-op when its node is absent and swallows any error, so the
		/// document still reaches validation.
		/// </summary>
		private void LoadMicroStationNode(XmlDocument xmldoc)
		{
			try
			{
				XmlNode tmpNode = xmldoc.SelectSingleNode("/BatchSettingsDocument/MicroStation/Version");
				if (tmpNode != null) tmpNode.ParentNode.RemoveChild(tmpNode);
			}
			catch { }
		}
		private void LoadDesignFilesNode(XmlDocument xmldoc)
		{
			try
			{
				XmlNode tmpNode;
				tmpNode = xmldoc.SelectSingleNode("/BatchSettingsDocument/DesignFiles");
				if (tmpNode != null)
				{
					XmlNode node = tmpNode.SelectSingleNode("./ExcludeFolders");
					// Adds an empty ExcludeFolders only when DesignFiles exists without one.
					if (node == null) XmlHelper.CreateChildNode(tmpNode, "ExcludeFolders");
				}
			}
			catch { }
		}
		private void LoadOperationsNode(XmlDocument xmldoc)
		{
			try
			{
				string query = "/BatchSettingsDocument/Commands";
				XmlNode node = xmldoc.SelectSingleNode(query);
				if (node == null) return;
				// RenameNode moves attributes and children across, so the settings stored under
				// Commands survive as Operations.
				XmlHelper.RenameNode(node, "Operations");
			}
			catch { }
		}
		private void LoadProcessingNode(XmlDocument xmldoc)
		{
			try
			{
				string query = "/BatchSettingsDocument/Operation";
				XmlNode node = xmldoc.SelectSingleNode(query);
				if (node == null) return;
				XmlHelper.RenameNode(node, "Processing");
			}
			catch { }
		}
		/// <summary>
		/// The template is parsed again on each call. Doc stays null unless the document contains
		/// every element and attribute path that the template has; extra content is allowed.
		/// </summary>
		internal void LoadDocument(XmlDocument xmldoc)
		{
			Doc = null;
			string xml = AssemblyHelper.GetEmbeddedResource("BRIVABEX.App.Xml.BatchSettingsDocument.xml");
			bool b = XmlHelper.ValidateDocument(xmldoc, xml);
			if (b == false) throw new Exception("Unable to load batch settings document: Invalid schema.");
			Doc = xmldoc;
		}





		/// <summary>
		/// Reads through App.SettingsDocument. The MicroStation FilePath must name an existing
		/// file, and at least one of DesignFiles Folder or ListFile must be non-blank;
		/// whitespace-only values count as blank because the getters trim.
		/// </summary>
		internal void ValidateData()
		{
			//MicroStation Path
			string mspath = App.SettingsDocument.GetMicroStation("FilePath");
			if (File.Exists(mspath) == false) throw new Exception("Invalid MicroStation path: " + mspath);

			string folder = App.SettingsDocument.GetDesignFiles("Folder");
			string listfile = App.SettingsDocument.GetDesignFiles("ListFile");
			if (folder.Length <= 0 && listfile.Length <= 0)
			{
				throw new Exception("No design files specified to process.");
			}
		}































		/// <summary>
		/// Example: "C:\Jobs\Road.Plan.xml" becomes "C:/Jobs/Road.Plan.xml"; the text after the
		/// last slash is "Road.Plan.xml", and cutting at the last dot gives "Road.Plan". An empty
		/// DocPath, or one ending in a separator, yields "Untitled".
		/// </summary>
		internal string GetBatchName()
		{
			int pos = 0;
			string s = "Untitled";
			try
			{
				if (DocPath.Length > 0)
				{
					string fpath = DocPath.Replace("\\", "/");
					pos = fpath.LastIndexOf("/");
					if (pos >= 0 && pos + 1 < DocPath.Length) s = DocPath.Substring(pos + 1);
				}
				pos = s.LastIndexOf(".");
				if (pos >= 0) s = s.Substring(0, pos);
			}
			catch { }
			return s;
		}




		internal string GetOperation(string node_name)
		{
			string xpath = "/BatchSettingsDocument/Operations/" + node_name;
			return XmlHelper.GetInnerText(Doc, xpath).Trim();
		}
		/// <summary>
		/// Like the other setters, this does nothing when the element is missing and never creates
		/// it.
		/// </summary>
		internal void SetOperation(string node_name, string node_value)
		{
			string xpath = "/BatchSettingsDocument/Operations/" + node_name;
			XmlHelper.SetInnerText(Doc, xpath, node_value);
		}






		internal void SetDesignFiles(string node_name, string node_value)
		{
			string xpath = "/BatchSettingsDocument/DesignFiles/" + node_name;
			XmlHelper.SetInnerText(Doc, xpath, node_value);
		}
		internal string GetDesignFiles(string node_name)
		{
			string xpath = "/BatchSettingsDocument/DesignFiles/" + node_name;
			return XmlHelper.GetInnerText(Doc, xpath).Trim();
		}

		internal string GetMicroStation(string node_name)
		{
			string xpath = "/BatchSettingsDocument/MicroStation/" + node_name;
			return XmlHelper.GetInnerText(Doc, xpath).Trim();
		}
		internal void SetMicroStation(string node_name, string node_value)
		{
			string xpath = "/BatchSettingsDocument/MicroStation/" + node_name;
			XmlHelper.SetInnerText(Doc, xpath, node_value);
		}



		internal string GetProcessing(string node_name)
		{
			string xpath = "/BatchSettingsDocument/Processing/" + node_name;
			return XmlHelper.GetInnerText(Doc, xpath).Trim();
		}
		internal void SetProcessing(string node_name, string node_value)
		{
			string xpath = "/BatchSettingsDocument/Processing/" + node_name;
			XmlHelper.SetInnerText(Doc, xpath, node_value);
		}

		
    
		internal bool GetReprocessing()
		{
			bool b = false;
			// Missing or non-boolean text gives false. The setter writes "True" or "False", which
			// bool.Parse reads back.
			try { b = bool.Parse(GetProcessing("Reprocessing")); }
			catch { }
			return b;
		}
		internal void SetReprocessing(bool flag_value)
		{
			SetProcessing("Reprocessing", flag_value.ToString());
		}

		/// <summary>
		/// Reads a named attribute of Processing/Reprocessing and returns false when it is absent
		/// or unparseable. SetReprocessingFlag only updates an attribute that already exists.
		/// </summary>
		internal bool GetReprocessingFlag(string attribute_name)
		{
			bool b = false;
			try
			{
				string xpath = "/BatchSettingsDocument/Processing/Reprocessing";
				b = bool.Parse(XmlHelper.GetAttributeValue(Doc, xpath, attribute_name));
			}
			catch { }
			return b;
		}
		internal void SetReprocessingFlag(string flag_name, bool flag_value)
		{
			string xpath = "/BatchSettingsDocument/Processing/Reprocessing";
			XmlHelper.SetAttributeValue(Doc, xpath, flag_name, flag_value.ToString());
		}

		internal bool GetShowSummaryReport()
		{
			bool b = false;
			try { b = bool.Parse(GetProcessing("ShowSummaryReport")); }
			catch { }
			return b;
		}
		internal void SetShowSummaryReport(bool flag_value)
		{
			SetProcessing("ShowSummaryReport", flag_value.ToString());
		}


		internal int GetMSV8OpenV7Files()
		{
			int n = 0;
			// Returns 0 when the element is missing or is not an integer.
			try { n = int.Parse(GetMicroStation("MSV8OpenV7Files")); }
			catch { }
			return n;
		}

		internal bool GetDesignFilesSubfolders()
		{
			bool b = false;
			try { b = bool.Parse(GetDesignFiles("Subfolders")); }
			catch { }
			return b;
		}






		internal string GetMdlPath()
		{
			string frm_path = App.AssemblyFolderPath + "\\";
			frm_path += "BRIVABEX.Batch.ma";
			return frm_path;
		}

		/// <summary>
		/// A value with no slash or backslash is a bare file name placed in the design files
		/// folder, with ".xml" added unless it already ends that way in any case. A blank value
		/// gives "&lt;folder&gt;\&lt;batch name&gt;.Process.xml", and a value with a separator is
		/// returned unchanged. Example: Folder "D:\Work\" and ProcessDocument "run" give
		/// "D:\Work\run.xml".
		/// </summary>
		internal string GetProcessDocumentPath()
		{
			string process_path = GetProcessing("ProcessDocument");
			//if this is a filename, put it in the same folder as the project
			if (process_path.IndexOf("/") < 0 && process_path.IndexOf("\\") < 0)
			{
				string folder = GetDesignFilesFolderPath() + "\\";
				if (process_path.Length > 0)
				{
					process_path = folder + process_path;
					process_path = process_path.Trim();
					//make sure it has .xml
					string upperstr = process_path.ToUpper();
					if (upperstr.EndsWith(".XML") == false) process_path += ".xml";
				}
				else
				{
					process_path = folder + GetBatchName() + ".Process.xml";
				}
			}
			return process_path;
		}

		/// <summary>
		/// For a bare or blank ProcessDocument the stored name is ignored, giving
		/// "&lt;folder&gt;\&lt;batch name&gt;.Process.Summary.htm". Otherwise the text from the
		/// last dot is replaced, so "D:/out/run.xml" becomes "D:/out/run.Summary.htm". With no dot
		/// past the first character, ".SummaryReport.htm" is appended.
		/// </summary>
		internal string GetSummaryReportPath()
		{
			string process_path = GetProcessing("ProcessDocument");

			//if this is a filename, put it in the same folder as the project
			if (process_path.IndexOf("/") < 0 && process_path.IndexOf("\\") < 0)
			{
				string folder = GetDesignFilesFolderPath() + "\\";
				process_path = folder + GetBatchName() + ".Process.Summary.htm";
			}
			else
			{
				int pos = process_path.LastIndexOf(".");
				if (pos > 0) process_path = process_path.Substring(0, pos) + ".Summary.htm";
				else process_path += ".SummaryReport.htm";
			}
			return process_path;
		}

		/// <summary>
		/// Uses Folder, or if that is blank, the part of ListFile before its last separator.
		/// Trailing slashes and backslashes are removed, so "D:\Work\" becomes "D:\Work"; returns
		/// "" when neither yields a folder.
		/// </summary>
		internal string GetDesignFilesFolderPath()
		{
			string folder = GetDesignFiles("Folder");
			if (folder.Length <= 0)
			{
				string listfile = GetDesignFiles("ListFile");
				if (listfile.Length > 0)
				{
					string fpath = listfile.Replace("\\", "/");
					int pos = fpath.LastIndexOf("/");
					if (pos > 0) folder = listfile.Substring(0, pos);
				}
			}
			folder = folder.TrimEnd(new char[] { '/', '\\' });
			return folder;
		}
	}
}
