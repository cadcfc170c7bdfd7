using System;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.GeometryNET;
using Bentley.MstnPlatformNET;
using Common.AECObjects;

namespace BraviLia
{
    /// <summary>
    /// Add-in entry point. The MdlTaskID is the task name the add-in is loaded under.
    /// </summary>
    [AddIn(MdlTaskID = "BraviLia")]
    public sealed class SignsApp : AddIn
    {
        /// <summary>
        /// Object containing settings from the Config xml such as version number and other info 
        /// needed by Config dialogs and Info dialog.
        /// </summary>
        public static SignsCommon.ApplicationSettings appSettings;

        /// <summary>
        /// Gates the Modify branch of ElementChangedInModel. Every setup and close path resets it
        /// to false, so moved elements are ignored until something sets it to true.
        /// </summary>
        public static bool ModifyEventEnabled { get; set; } = false;
        internal static PeltelinSigns peltelinSigns = null;

        /// <summary>
        /// MainForm to hold the Microstation DockForm (typed as the form it is, so the add-in loads where the WPF
        /// assemblies its panels host are missing; only opening it needs them).
        /// </summary>
        public static Form mainForm;


        public SignsApp(System.IntPtr mdlDesc)
            : base(mdlDesc)
        {
            // App is set first because Instance() and the form constructors read it.
            App = this;

            (new PostItemType()).SetPropertiesIsReadOnly(true);

            Common.LogUtility.Initialize("\\PeltelinSigns.Log", "\\CADManage");
            Common.PayItemDBUtility.InitializePayItemDatabase();
            Common.PayItemDBUtility.InitializeAECMergeDatabase();
        }
        public static SignsApp App { get; private set; }

        /// <summary>
        /// Helper property to save the cell library that was used to load a cell with the Placement tool.
        /// </summary>
        public static string CellLibraryFolderForPlacement { get; set; }


        /// <summary>
        /// Helper property to save the cell library that was used to load a cell with the Placement tool.
        /// </summary>
        public static string CellLibraryForPlacement { get; set; }

        /// <summary>
        /// Helper method to save the cell name that was used to load a cell with the Placement tool.
        /// </summary>
        public static string CellNameForPlacement { get; set; }

        /// <summary>
        /// Helper method to save the Cell header element when connecting an OH / Pedestal sign post.
        /// </summary>
        internal static Bentley.Interop.MicroStationDGN.CellElement Assembly2ConnectCell { get; set; }


        public static Bentley.Interop.MicroStationDGN.Application microstation { get; private set; }

        public static AECMergeDatabase aecdb { get => Common.PayItemDBUtility.aecdb; set => Common.PayItemDBUtility.aecdb = value; }





        protected override int Run(String[] commandLine)
        {
            // Removing the handler before adding it leaves a single SaveSettings subscription even
            // if Run is called again. Every user setting change is saved immediately.
            Cadmanage.Properties.Settings.Default.PropertyChanged -= SaveSettings;
            Cadmanage.Properties.Settings.Default.PropertyChanged += SaveSettings;

            //  Hook the "session changed" event to determine if 
            //  a file is being unloaded before it actually happens.
            Session.Instance.OnMasterFileChanging += delegate (DgnFile DgnFile)
            {
                // Runs before the current file unloads, so the panel closes while its file is
                // still open.
                CloseMainForm();
            };

            //  Hook the "file loaded" event to determine if 
            //  a file has been open when operation reaches this point
            Session.Instance.OnMasterFileStart += delegate (DgnFile DgnFile)
            {
                // Setup the Tools MainForm dock window.
                SetupMainForm();
            };
            // Clear the cell cache when the udnerlying dgn file changes
            Session.Instance.OnMasterFileStart += delegate (DgnFile DgnFile)
            {
                // A separate handler on the same event, so every new master file both rebuilds the
                // panel and empties the cell cache.
                ClearCellCache();
            };

            return 0;
        }

        private void ClearCellCache()
        {
           CellCache.Clear();
        }

        /// <summary>
        /// Setup the Signs Main Form that holds the Microstation dock form
        /// </summary>
        private void SetupMainForm()
        {
            // A new MainForm is created for each master file. The previous one is closed by
            // CloseMainForm before the file changes.
            ModifyEventEnabled = false;
            mainForm = new MainForm();
            mainForm.Show();
        }

        /// <summary>
        /// Close the Main form. Used when unloading the file.
        /// </summary>
        private void CloseMainForm()
        {
            // Modify handling is switched off before the form closes.
            ModifyEventEnabled = false;
            ((MainForm)mainForm).CloseCompletely();
        }

        public static SignsApp Instance()
        {

            return App;
        }

        /// <summary>
        /// Called from the LoadMain key-in. The COM application and the PeltelinSigns instance are
        /// set before the change handler is attached, because the handler uses them.
        /// </summary>
        internal void LoadMain()
        {
            microstation = 
                Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp;

            peltelinSigns = new PeltelinSigns();
            ModifyEventEnabled = false;
            Bentley.MstnPlatformNET.AddIn.ElementChangedEventHandler evtHandlr = new Bentley.MstnPlatformNET.AddIn.ElementChangedEventHandler(ElementChangedInModel);
            App.ElementChangedEvent += evtHandlr;
            SignsCommon.ApplicationFolders folders = new SignsCommon.ApplicationFolders
            {
                AssemblyLocation = GetType().Assembly.Location
            };
            appSettings = new SignsCommon.ApplicationSettings(folders.AppExecutable);

            // Presets are loaded once here. If the XML file is missing, the list stays empty.
            PeltelinSigns.labelSettings = new LabelSettings();
            PeltelinSigns.IsPlacementCmd = false;

            SetupMainForm();

            // The tooltip application is loaded first, then enabled or disabled from the saved
            // user setting.
            Session.Instance.Keyin("mdl load PELTELINToolTip");
            if (Cadmanage.Properties.Settings.Default.userShowToolTips)
            {
                Session.Instance.Keyin("PELTELINToolTip ENABLE");
            } 
            else
            {
                Session.Instance.Keyin("PELTELINToolTip DISABLE");
            }
        }

        /// <summary>
        /// Global switch read by ReconnectAllAssemblyPosts. When it is false, moved assemblies and
        /// posts keep their old connectors.
        /// </summary>
        public static bool ReconnectAllAssemblyPostsEnabled { get; set; } = true;

        /// <summary>
        /// Tests whether two elements have origins that differ
        /// </summary>
        /// <param name="c0">The first element</param>
        /// <param name="c1">The second element</param>
        /// <returns>true if the elements are both cells and have different origins</returns>
        private static bool TestCellsAndMovedOrigins(Element c0, Element c1)
        {
            // Matched on the type name string, so any element type whose name contains
            // CellHeaderElement passes.
            if (!c0.GetType().ToString().Contains("CellHeaderElement")) return false;
            if (!c1.GetType().ToString().Contains("CellHeaderElement")) return false;

            DPoint3d originOld = new DPoint3d(0, 0, 0);
            (c0 as CellHeaderElement).GetSnapOrigin(out originOld);

            DPoint3d originNew = new DPoint3d(0, 0, 0);
            (c1 as CellHeaderElement).GetSnapOrigin(out originNew);

            // Origins are compared exactly. Any movement of the snap origin, however small,
            // returns true.
            if (originOld.Equals(originNew))
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Tests whether two elements have different stations
        /// </summary>
        /// <param name="c0">The first element</param>
        /// <param name="c1">The second element</param>
        /// <returns>true if the stations of the two elements differ</returns>
        private static bool IsStationChange(Element c0, Element c1)
        {
            // Station strings are compared exactly, so differences only in case or spacing count
            // as a change.
            string stationOld = (new PostItemType(c0)).Station;
            string stationNew = (new PostItemType(c1)).Station;

            if (stationOld.Equals(stationNew))
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Keeps labels, connectors and stations in step with assemblies and posts when elements
        /// are deleted or modified.
        /// </summary>
        private static void ElementChangedInModel(object sender, Bentley.MstnPlatformNET.AddIn.ElementChangedEventArgs Args)
        {
            // While a placement command runs, every change is ignored, including deletes.
            if (PeltelinSigns.IsPlacementCmd) return;

            var TrkTyId = Args.Change;
            
            if (TrkTyId == Bentley.MstnPlatformNET.AddIn.ChangeTrackKind.Delete)
            {
                var oldel = Bentley.DgnPlatformNET.Elements.Element.GetFromElementRef(Args.OldElementRef);
                if (SignsItemTypeLibrary.IsAssemblyElement(oldel))
                {
                    // Labels and connectors are keyed by the deleted element's id, so they are
                    // removed before the id is gone from the model.
                    PeltelinSigns.RemoveLabels((long)oldel.ElementId);
                    PeltelinSigns.RemoveConnectorByItemId((long)oldel.ElementId);
                    
                }
                else if (SignsItemTypeLibrary.IsPostElement(oldel))
                {
                    PeltelinSigns.RemoveLabels((long)oldel.ElementId);
                    PeltelinSigns.RemoveConnectorByItemId((long)oldel.ElementId);
                }
                else
                {
                    LabelItemType labelItemType = new LabelItemType(oldel);
                    // HasShape must be exactly "True". Other casings leave the shape in place.
                    if (labelItemType.IsValid && labelItemType.HasShape == "True")
                    {
                        PeltelinSigns.RemoveShapeWithId((long)oldel.ElementId);
                    }
                }
            }
            else if (TrkTyId == Bentley.MstnPlatformNET.AddIn.ChangeTrackKind.Modify)
            {
                // Return if elements being modified shouldn't be updated
                if(!ModifyEventEnabled) return;
                
                // The old element comes from OldElementRef and the new one from the event
                // arguments. Reconnection runs only when both are cells whose origins have
                // moved.
                bool test = TestCellsAndMovedOrigins(Bentley.DgnPlatformNET.Elements.Element.GetFromElementRef(Args.OldElementRef),
                                                    Args.NewElement);

                if (test)
                {
                    if (SignsItemTypeLibrary.IsAssemblyElement(Args.NewElement))
                    {
                        ReconnectAllAssemblyPosts(Args.NewElement);
                    }
                    else if (SignsItemTypeLibrary.IsPostElement(Args.NewElement))
                    {
                        // Connectors are replaced before the post and label stations are updated.
                        ReconnectAllAssemblyPosts(Args.NewElement);
                        ElementUtility.UpdatePostAndLabelStation(Args.NewElement);
                    }
                }
                else
                {
                    return;
                }
            }
                  
        }

        private static void ReconnectAllAssemblyPosts(Element element)
        {
            if (!ReconnectAllAssemblyPostsEnabled) return;

            AssemblyItemType assembly = null;

            if (SignsItemTypeLibrary.IsAssemblyElement(element))
            {
                assembly = new AssemblyItemType(element);
            }
            else if (SignsItemTypeLibrary.IsPostElement(element))
            {
                // The name is read first so that a lookup by name can still be made if the linked
                // assembly is not valid.
                string currentAssemblyName = new PostItemType(element).AssemblyName;
                var assemblyElement = PeltelinSigns.FindAssemblyFromPostElement(element);

                if (assemblyElement == null) return;

                assembly = new AssemblyItemType(assemblyElement);
                if (!assembly.IsValid)
                {
                    //Backwards compatible with designs before things were in sync.
                    assembly = ElementUtility.FindAssemblyByName(currentAssemblyName);                    
                }
            }

            if (assembly == null || !assembly.IsValid)
            {
                Common.LogUtility.LogError("ReconnectAllAssemblyPosts(): Invalid element");
                return;
            }

            // Connectors are replaced for every post of the assembly, not only for the element
            // that changed.
            ElementUtility.ReplaceConnectors(PeltelinSigns.FindAllPostsFromAssemblyElement(assembly.Element));
        }

        private static void SaveSettings(object sender, PropertyChangedEventArgs e)
        {
            Cadmanage.Properties.Settings.Default.Save();
        }

        public static Bentley.DgnPlatformNET.DgnModel GetActiveDgnModel()
        {
            return Session.Instance.GetActiveDgnModel();
        }
        public static Bentley.DgnPlatformNET.DgnFile GetActiveDgnFile()
        {
            return Session.Instance.GetActiveDgnFile();
        }

        internal void HorizontalAlignmentReport(bool reportAsAnnotation)
        {
        }
        

        /// <summary>
        /// Get the name of the calling method
        /// </summary>
        /// <returns>Name of the method</returns>
        public static string GetCaller([System.Runtime.CompilerServices.CallerMemberName] string caller = null)
        {
            return caller;
        }
    }
}
