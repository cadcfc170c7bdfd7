/*
 * Implements the RalbeZa command, which shows a palette holding the backup control and scans Civil
 * 3D drawings for subassemblies. The command stores the active document, database and editor in
 * static fields and creates the palette set only once; later runs show the same palette again and
 * subscribe to the document events again. The control's search button calls
 * FindAllDrawingsInProject, then calls LookForSubAssembliesInFileNonGraphically for each drawing.
 * That method reads the drawing into a side database and appends names, assembly paths, help files
 * and catalog paths to the lists on the static UcSubAssemblyBackup instance. CreatePaletteSet
 * creates that instance, so the command must run before any scan.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Forms;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.Windows;
using Autodesk.Civil;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;
using RalbeZa.UserControls;
using System.Drawing;


namespace RalbeZa
{
    /// <summary>
    /// Holds static state shared by the command, the palette and the control. The instance methods
    /// act as the command and the event handlers, while the scanning helpers are static so the
    /// control can call them through the class name.
    /// </summary>
    public class Commands
    {
        /// <summary>
        /// The single control shown in the palette. The scan writes its results into this control's
        /// lists, so this field must be set by CreatePaletteSet before any search runs.
        /// </summary>
        internal static UserControls.UcSubAssemblyBackup UcSubAssemblyBackup;
        /// <summary>
        /// Created on the first run of the command and kept afterwards, so later runs only make it
        /// visible again.
        /// </summary>
        private static PaletteSet _paletteSet;
        /// <summary>
        /// Set by InitDoc and refreshed when a document is activated. The control writes its
        /// command-line messages through Ed, so Ed must be set before any button is used.
        /// </summary>
        internal static Autodesk.AutoCAD.ApplicationServices.Document Doc;
        internal static Autodesk.AutoCAD.DatabaseServices.Database  Db;
        internal static Autodesk.AutoCAD.EditorInput.Editor Ed;

        /// <summary>
        /// Subassembly Object custom data
        /// </summary>
        public class SubassemblyObjectList
        {
            /// <summary>
            /// The scan sets only one property on each record: DLL, HelpFile or AtcFile. Code that
            /// reads these records therefore tests each property for empty before using it.
            /// </summary>
            public string Name { get; set; }
            public string AtcFile { get; set; }
            public string DLL { get; set; }
            public string HelpFile { get; set; }
        }

        /// <summary>
        /// Command-line entry point. It captures the active document before building or showing the
        /// palette, because the control's handlers write through Commands.Ed.
        /// </summary>
        [CommandMethod("RalbeZa")]
        public void Packer()
        {
            InitDoc();
            CreatePaletteSet();
        }

        private void InitDoc()
        {
            Doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            Db = Doc.Database;
            Ed = Doc.Editor;
        }

        /// <summary>
        /// Builds the palette set and its control only when none exists yet, then shows it and
        /// subscribes to the document events.
        /// </summary>
        private void CreatePaletteSet()
        {
            if (_paletteSet == null)
            {
                // The control is created before the palette so that the static field is ready for
                // the scan methods and the event handlers that read it.
                UcSubAssemblyBackup = new UcSubAssemblyBackup();
                _paletteSet = new PaletteSet("PELTELIN Subassembly Backup Utility") { 
                    Style =  PaletteSetStyles.ShowPropertiesMenu | PaletteSetStyles.ShowAutoHideButton | PaletteSetStyles.ShowCloseButton | PaletteSetStyles.NameEditable, 
                    MinimumSize = new System.Drawing.Size(300,300)
                };
                // Hosts the WPF control inside the palette as a tab named SBU.
                _paletteSet.AddVisual("SBU", UcSubAssemblyBackup);
                // Used to apply the AutoCAD colour theme again each time the palette is shown.
                _paletteSet.StateChanged += PaletteSet_StateChanged;
            }

            _paletteSet.KeepFocus = true;
            // Shown on every run of the command, including runs that reuse an existing palette.
            _paletteSet.Visible = true;
            // Event linked to the current Document
            Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.DocumentActivated += new Autodesk.AutoCAD.ApplicationServices.DocumentCollectionEventHandler(Doc_DocumentActivated);
            // Before a document closes, the handler unbinds the result grid.
            Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.DocumentToBeDestroyed += new Autodesk.AutoCAD.ApplicationServices.DocumentCollectionEventHandler(Doc_DocumentToBeDestroyed);
            // Deactivation is routed to the same handler, so switching to another drawing also
            // empties the grid.
            Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.DocumentToBeDeactivated += new Autodesk.AutoCAD.ApplicationServices.DocumentCollectionEventHandler(Doc_DocumentToBeDestroyed);
        }

        #region ATC File Locator

        /// <summary>
        /// Opens the selected file to look for subassemblies without interacting with the AutoCAD UI
        /// </summary>
        /// <param name="file"></param>
        internal static void LookForSubAssembliesInFileNonGraphically(FileInfo file)
        {
            // A failure while opening or reading the drawing is written to the debug output, and
            // the drawing adds no records.
            try
            {
                string subDLL = "";
                // A side database, with no default drawing and no document, reads the file without
                // opening it in the editor. The using block disposes it after the catalog record
                // has been added.
                using (Database workingDB = new Database(false, true))
                {
                    // The file is opened for read with full sharing, so drawings that are already
                    // open can still be read.
                    workingDB.ReadDwgFile(file.FullName, FileOpenMode.OpenForReadAndAllShare, false, string.Empty);
                    Transaction tr = workingDB.TransactionManager.StartTransaction();
                    using (tr)
                    {
                        // The Civil document wrapped around the side database lists the
                        // subassembly definitions stored in that drawing.
                        var civDoc = CivilDocument.GetCivilDocument(workingDB);
                        SubassemblyCollection subassemblyCollection = civDoc.SubassemblyCollection;
                        List<SubassemblyObjectList> sol = new List<SubassemblyObjectList>();
                        foreach (ObjectId id in subassemblyCollection)
                        {
                            // An error on one subassembly is logged and the loop moves on, so one
                            // bad entry does not stop the scan of the rest of the drawing.
                            try
                            {
                                Subassembly sub = (Subassembly)tr.GetObject(id, OpenMode.ForRead);
                                System.Diagnostics.Debug.WriteLine("\tSub: " + sub.Name);
                                // subassemblyList is one seen-set shared by names and help-file
                                // paths. A name not seen before adds a record holding only its
                                // assembly path, and that path becomes the source of this
                                // drawing's catalog path. If the drawing has only names that were
                                // already seen, subDLL stays empty.
                                if (UcSubAssemblyBackup.subassemblyList.Exists(x => x == sub.Name) == false)
                                {
                                    UcSubAssemblyBackup.subassemblyList.Add(sub.Name);
                                    UcSubAssemblyBackup.LoadSubassemblyData.Add(new SubassemblyObjectList() { DLL = sub.GeometryGenerator.ProjectOrAssemblyName});
                                    subDLL = sub.GeometryGenerator.ProjectOrAssemblyName;
                                }
                                // Help files are checked against the same list, so each new help
                                // path adds one record that holds only the help file.
                                if (UcSubAssemblyBackup.subassemblyList.Exists(x => x == sub.HelpFile) == false)
                                {
                                    UcSubAssemblyBackup.subassemblyList.Add(sub.HelpFile);
                                    UcSubAssemblyBackup.LoadSubassemblyData.Add(new SubassemblyObjectList() { HelpFile = sub.HelpFile });
                                }
                                // Maps each name to its assembly path for the result grid. The
                                // first drawing that contains a name decides the path stored for
                                // it.
                                if (!UcSubAssemblyBackup.subassemblyDictionary.ContainsKey(sub.Name))
                                {
                                    UcSubAssemblyBackup.subassemblyDictionary.Add(sub.Name, sub.GeometryGenerator.ProjectOrAssemblyName);
                                }
                            }
                            catch (Autodesk.AutoCAD.Runtime.Exception ex)
                            {
                                System.Diagnostics.Debug.WriteLine(ex.Message);
                            }
                            catch (System.Exception ex)
                            {
                                System.Diagnostics.Debug.WriteLine(ex.Message);
                            }
                        }
                    }

                    // The catalog path comes from the assembly's folder: "C:\Parts\X.dll" gives
                    // "C:\Parts\PELTELINSubassemblies.atc". One record is added per drawing, so
                    // the same path can appear several times.
                    if (string.IsNullOrEmpty(subDLL) == false)
                    {
                        string projectDirectory = System.IO.Path.GetDirectoryName(subDLL);
                        string atcFilesDir = projectDirectory + "\\PELTELINSubassemblies.atc";
                        UcSubAssemblyBackup.LoadSubassemblyData.Add(new SubassemblyObjectList() { AtcFile = atcFilesDir });
                    }
                }
            }
            catch (Autodesk.AutoCAD.Runtime.Exception ex)
            {
                System.Diagnostics.Debug.WriteLine(ex.Message);
            }
        }
    #endregion

    #region Open File
    /// <summary>
    /// Opens the drawing in the editor when the file exists, and otherwise writes a message on the
    /// active document's command line. Either way the path is returned unchanged.
    /// </summary>
    internal static string OpenDWG(string fileName)
        {
            // start checking for the drawing
            Autodesk.AutoCAD.ApplicationServices.DocumentCollection docCol = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager;
            if (System.IO.File.Exists(fileName))
            {
                // Passing false as the read-only flag opens the drawing for editing.
                DocumentCollectionExtension.Open(docCol, fileName, false); // returns Document object
            }
            else
            {
                Document acDoc = docCol.MdiActiveDocument;
                acDoc.Editor.WriteMessage("File " + fileName + " does not exist.");
            }
            return fileName;
        }

  #endregion

        #region Search

        /// <summary>
        /// Searches the parent directories of the given path for the project root,
        /// which is the first directory that contains a _meta_info sub directory.
        /// </summary>
        /// <param name="drawingPath"></param>
        /// <returns>The project root path, or an empty string when none is found.</returns>
        internal static string FindProjectRoot(string drawingPath)
        {
            // Returned when the walk reaches the top of the drive without finding a match.
            string projectDirectory = string.Empty;
            bool originLocation = true;
            // The walk starts at the parent, so the given path itself is never tested. For
            // C:\A\B\x.dwg it checks C:\A\B, then C:\A, then C:\, and stops there because C:\ has
            // no parent.
            DirectoryInfo testDir = new DirectoryInfo(drawingPath).Parent;
            while (originLocation)
            {
                if(testDir != null)
                {
                        List<DirectoryInfo> contents = testDir.GetDirectories().ToList();
                        // ToLower makes the match case-insensitive, so a folder named _META_INFO
                        // also counts.
                        bool Result = contents.Any(directory => directory.Name.ToLower() == "_meta_info");
                        if (Result)
                        {
                            return testDir.FullName;
                        }
                        else 
                        {
                            if (testDir.Parent != null)
                            {
                                testDir = testDir.Parent;
                            }
                            else
                            {
                                originLocation = false;
                            }
                        }
                }
                else
                {
                    originLocation = false;
                }
         }
             return projectDirectory;
         }

        /// <summary>
        /// To find all AutoCAD Civil 3D .dwg files in the working project directory.
        /// </summary>
        /// <param name="projectPath"></param>
        /// <returns> peltelinFiles (List<FileInfo>) .dwg file information </returns>
      internal static List<FileInfo> FindAllDrawingsInProject(string projectPath)
      {
          DirectoryInfo selectedDir = new DirectoryInfo(projectPath);
          // Searches every subfolder recursively. GetFiles throws if the folder does not exist.
          var peltelinFiles = selectedDir.GetFiles("*.dwg", System.IO.SearchOption.AllDirectories).ToList();
          return peltelinFiles;
      }

      internal static void LookForSubAssembliesInFileGraphically(FileInfo file)
      {

      }
      #endregion


        #region Search Subassemblies

      private static void LookForSubAssemblies(Database db)
        {
            
        }

        private static void LookForSubAssemblies()
        {
		}
        #endregion

        /// <summary>
        /// Points the static document fields at the newly active drawing, but only once the palette
        /// exists.
        /// </summary>
        private void Doc_DocumentActivated(object sender, DocumentCollectionEventArgs e)
        {
            if (_paletteSet != null)
            {
                if (e.Document != null)
                {
                    Doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
                    Db = Doc.Database;
                    Ed = Doc.Editor;
                }
            }
        }

        /// <summary>
        /// Unbinds the result grid. The collected lists stay in the control.
        /// </summary>
        private void Doc_DocumentToBeDestroyed(object sender, DocumentCollectionEventArgs e)
        {
            if (_paletteSet != null)
            {
                UcSubAssemblyBackup.dataGridSubList.ItemsSource = null;
            }
        }

        /// <summary>
        /// Reads the colour theme again whenever the palette becomes visible, because the setting
        /// may have changed while the palette was hidden.
        /// </summary>
        private void PaletteSet_StateChanged(object sender, PaletteSetStateEventArgs e)
        {
            if (e.NewState == StateEventIndex.Show)
            {
                UcSubAssemblyBackup.CheckTheme();
            }
        }
    }
}
