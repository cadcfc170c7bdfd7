// Stand-in for the running Bentley CAD host's state (the host program cannot be had here): where messages are printed,
// the configuration variables, the active design file and model, the loaded add-ins, the active tool and the selection.
// ustation.exe and the API classes of this library all work on this one state.
using System;
using System.Collections.Generic;
using System.IO;

namespace Bentley.Host
{
    public static class HostRuntime
    {
        /// <summary>Where the host's messages go (message centre, status bar, key-in echo).</summary>
        public static TextWriter Out { get; set; } = Console.Out;

        public static Dictionary<string, string> Variables { get; } = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);

        public static DesignData ActiveDesign { get; set; }

        public static ModelData ActiveModel { get; set; }

        public static List<LoadedAddIn> AddIns { get; } = new List<LoadedAddIn>();

        /// <summary>The installed tool (a DgnElementSetTool), or null.</summary>
        public static object ActiveTool { get; set; }

        public static List<ElementData> Selection { get; } = new List<ElementData>();

        /// <summary>The level new elements are placed on.</summary>
        public static string ActiveLevel { get; set; } = "Default";

        public static void Print(string text)
        {
            Out.WriteLine(text);
            Out.Flush();
        }

        /// <summary>Runs one key-in as if typed into the host.</summary>
        public static void Keyin(string keyin)
        {
            KeyinDispatcher.Dispatch(keyin);
        }

        /// <summary>Makes a design file the active one (the model active when it was saved, else its first model active)
        /// and keeps _DGNDIR/_DGNFILE in step.</summary>
        public static void Activate(DesignData design)
        {
            if (ActiveDesign != null)
                Bentley.MstnPlatformNET.AddIn.RaiseNewDesignFile(Bentley.MstnPlatformNET.AddIn.NewDesignFileEventArgs.When.BeforeDesignFileClose);
            if (ActiveDesign != null && design != null)
                Bentley.MstnPlatformNET.Session.Instance.RaiseMasterFileChanging(new Bentley.DgnPlatformNET.DgnFile(design));
            ActiveDesign = design;
            ActiveModel = design != null && design.Models.Count > 0 ? design.FindModel(design.ActiveModelName) ?? design.Models[0] : null;
            Selection.Clear();
            if (design != null && design.Path != null)
            {
                Variables["_DGNFILE"] = design.Path;
                Variables["_DGNDIR"] = Path.GetDirectoryName(Path.GetFullPath(design.Path)) + Path.DirectorySeparatorChar;
            }
            if (design != null)
                Bentley.MstnPlatformNET.AddIn.RaiseNewDesignFile(Bentley.MstnPlatformNET.AddIn.NewDesignFileEventArgs.When.AfterDesignFileOpen);
            if (design != null)
                Bentley.MstnPlatformNET.Session.Instance.RaiseMasterFileStart(new Bentley.DgnPlatformNET.DgnFile(design));
            if (design != null)
                Bentley.MicroStation.AddIn.RaiseNewDesignFile();
        }

        /// <summary>Unloads every add-in and forgets the design file, variables, tool and selection (a fresh host).</summary>
        public static void Reset()
        {
            foreach (LoadedAddIn addIn in AddIns.ToArray())
                AddInLoader.Unload(addIn);
            AddIns.Clear();
            Variables.Clear();
            ActiveDesign = null;
            ActiveModel = null;
            ActiveTool = null;
            ActiveLevel = "Default";
            Selection.Clear();
            ActiveSettings.Reset();
        }
    }
}
