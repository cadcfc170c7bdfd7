using System;
using System.Collections;
using System.IO;
using System.Xml;
using BRIVABEX.Helpers;

namespace BRIVABEX.App.Xml
{
   /// <summary>
   /// The batch's process log (App.SettingsDocument.GetProcessDocumentPath()): one File node per
   /// design file with its path, file stamp, start_time, process_time and status (success, error or
   /// skipped, with a note). A log left by an earlier run is loaded, so reprocessing can pass over the
   /// files it already holds; the counts and lists cover this run's files, which the summary report
   /// lists.
   /// </summary>
   internal class BatchProcessDocumentWrapper
   {
      internal Application App;
      internal XmlDocument Doc;
      internal String DocPath = "";

      internal ArrayList SuccessFileNodes = new ArrayList();
      internal ArrayList SuccessFilePaths = new ArrayList();
      internal ArrayList SkippedFileNodes = new ArrayList();
      internal ArrayList SkippedFilePaths = new ArrayList();
      internal ArrayList ErrorFileNodes = new ArrayList();
      internal ArrayList ErrorFilePaths = new ArrayList();

      // The node of the design file being processed, appended once the next step starts.
      private XmlNode CurrentFileNode;
      private DateTime CurrentStartTime;

      internal BatchProcessDocumentWrapper(Application app)
      {
         App = app;
      }

      internal int SuccessCount { get { return SuccessFileNodes.Count; } }
      internal int SkippedCount { get { return SkippedFileNodes.Count; } }
      internal int ErrorCount { get { return ErrorFileNodes.Count; } }

      internal void LoadDocument()
      {
         DocPath = App.SettingsDocument.GetProcessDocumentPath();
         Doc = new XmlDocument();
         Doc.XmlResolver = null;
         try
         {
            Doc.Load(DocPath);
            if (Doc.SelectSingleNode("/BatchProcessDocument") == null) throw new Exception();
         }
         catch
         {
            Doc.LoadXml("<BatchProcessDocument />");
         }
         XmlHelper.SetAttributeValue(Doc, "/BatchProcessDocument", "batch", App.SettingsDocument.GetBatchName());
         SuccessFileNodes.Clear(); SuccessFilePaths.Clear();
         SkippedFileNodes.Clear(); SkippedFilePaths.Clear();
         ErrorFileNodes.Clear(); ErrorFilePaths.Clear();
         CurrentFileNode = null;
      }

      private XmlNode NewFileNode(String filepath)
      {
         // A file logged by an earlier run is logged again with this run's result.
         XmlNode old = FindFileNode(filepath);
         if (old != null) old.ParentNode.RemoveChild(old);
         XmlNode node = Doc.CreateElement("File");
         XmlHelper.AppendAttribute(node, "path", filepath);
         XmlHelper.AppendAttribute(node, "stamp", App.GetFileStamp(filepath));
         return node;
      }

      private XmlNode FindFileNode(String filepath)
      {
         foreach (XmlNode node in Doc.DocumentElement.SelectNodes("./File"))
            if (String.Compare(XmlHelper.GetAttributeValue(node, "path"), filepath, true) == 0) return node;
         return null;
      }

      /// <summary>Starts the log entry of the design file about to be opened.</summary>
      internal void CreateFileNode(String filepath)
      {
         CurrentFileNode = NewFileNode(filepath);
         CurrentStartTime = DateTime.Now;
         XmlHelper.AppendAttribute(CurrentFileNode, "start_time", CurrentStartTime.ToString("HH:mm:ss"));
      }

      /// <summary>
      /// Ends the current file's entry and adds it to the log: success when the design file opened
      /// and is the host's current file, else error.
      /// </summary>
      internal void AppendFileNode()
      {
         if (CurrentFileNode == null) return;
         UpdateFileProcessTime();
         String filepath = XmlHelper.GetAttributeValue(CurrentFileNode, "path");
         String current = "";
         try { current = App.SendMessage("GetCurrentDesignFilePath"); }
         catch { }
         bool opened = String.Compare(current.Replace("/", "\\").Trim(), filepath.Replace("/", "\\").Trim(), true) == 0;
         XmlHelper.AppendAttribute(CurrentFileNode, "status", opened ? "success" : "error");
         if (!opened) XmlHelper.AppendAttribute(CurrentFileNode, "note", "Design file not opened");
         Doc.DocumentElement.AppendChild(CurrentFileNode);
         (opened ? SuccessFileNodes : ErrorFileNodes).Add(CurrentFileNode);
         (opened ? SuccessFilePaths : ErrorFilePaths).Add(filepath);
         CurrentFileNode = null;
      }

      /// <summary>Writes the current file's elapsed time (mm:ss) to its entry.</summary>
      internal void UpdateFileProcessTime()
      {
         if (CurrentFileNode == null) return;
         TimeSpan elapsed = DateTime.Now - CurrentStartTime;
         XmlHelper.SetAttributeValue(CurrentFileNode, ".", "process_time", ((int)elapsed.TotalMinutes).ToString("00") + ":" + elapsed.Seconds.ToString("00"));
      }

      internal void AppendSkippedFile(String filepath, String note)
      {
         XmlNode node = NewFileNode(filepath);
         XmlHelper.AppendAttribute(node, "status", "skipped");
         XmlHelper.AppendAttribute(node, "note", note);
         Doc.DocumentElement.AppendChild(node);
         SkippedFileNodes.Add(node);
         SkippedFilePaths.Add(filepath);
      }

      /// <summary>
      /// When reprocessing, a file the log already holds is processed again only if the
      /// Reprocessing flag of its logged status (success, error, skipped) is set, or if it changed
      /// since (its file stamp differs and the "changed" flag is set). A file not in the log is processed.
      /// </summary>
      internal bool AllowFileReprocess(String filepath)
      {
         XmlNode node = FindFileNode(filepath);
         if (node == null) return true;
         if (App.SettingsDocument.GetReprocessingFlag(XmlHelper.GetAttributeValue(node, "status"))) return true;
         return App.SettingsDocument.GetReprocessingFlag("changed")
            && XmlHelper.GetAttributeValue(node, "stamp") != App.GetFileStamp(filepath);
      }
   }
}
