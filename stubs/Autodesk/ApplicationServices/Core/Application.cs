// Stand-in for Autodesk.AutoCAD.ApplicationServices.Core.Application: the host application itself: its
// documents, system variables and quit event. The running program (stubs/acad) ends a session through
// AutodeskHost.HostSession.Quit, which raises QuitWillStart.
using System;
using System.Collections.Generic;
using AutodeskHost;

namespace Autodesk.AutoCAD.ApplicationServices.Core
{
    public static partial class Application
    {
        private static readonly Dictionary<string, object> systemVariables = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase)
        {
            { "FILEDIA", (short)1 },
            { "CMDECHO", (short)1 },
            { "ACADVER", "24.3s (stand-in)" },
            { "PRODUCT", "AutoCAD" },
            { "OSMODE", (short)4133 },
            { "COLORTHEME", (short)0 },
            { "AUTOSNAP", (short)63 },
            // The stand-in's screen (Editor.PointToWorld): the 16 by 9 view on 1000 pixels.
            { "SCREENSIZE", new Autodesk.AutoCAD.Geometry.Point2d(1778, 1000) },
            { "LOGFILENAME", System.IO.Path.Combine(System.IO.Path.GetTempPath(), "Drawing1_1_1_0000.log") },
        };

        public static DocumentCollection DocumentManager { get; } = new DocumentCollection();

        public static event EventHandler QuitWillStart;
        /// <summary>Raised after a host variable is set (also CLAYER when the active drawing's current layer changes).</summary>
        public static event SystemVariableChangedEventHandler SystemVariableChanged;

        internal static void RaiseSystemVariableChanged(string name) =>
            SystemVariableChanged?.Invoke(null, new SystemVariableChangedEventArgs(name, true));
        public static event EventHandler BeginQuit;

        internal static void RaiseQuit()
        {
            BeginQuit?.Invoke(null, EventArgs.Empty);
            QuitWillStart?.Invoke(null, EventArgs.Empty);
        }

        /// <summary>Prints the alert (the host shows it in a box and waits for OK).</summary>
        public static void ShowAlertDialog(string message) => HostConsole.WriteLine("** " + message);

        /// <summary>Host variables; DWGNAME, DWGPREFIX, DWGTITLED (1 when its file is on disk), CLAYER, TILEMODE, CMDNAMES
        /// and CVPORT come from the active drawing.</summary>
        public static object GetSystemVariable(string name)
        {
            var doc = DocumentManager.MdiActiveDocument;
            switch (name.ToUpperInvariant())
            {
                case "DWGNAME": return doc == null ? "" : System.IO.Path.GetFileName(doc.Name);
                case "DWGPREFIX": return doc == null ? "" : System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(doc.Name)) + System.IO.Path.DirectorySeparatorChar;
                case "DWGTITLED": return (short)(doc != null && System.IO.File.Exists(doc.Name) ? 1 : 0);
                case "CLAYER": return doc == null ? "0" : ((Autodesk.AutoCAD.DatabaseServices.SymbolTableRecord)doc.Database.Clayer.Target)?.Name ?? "0";
                case "TILEMODE": return (short)(doc == null || doc.Database.GetHeaderValue("TILEMODE") != "0" ? 1 : 0);
                case "CMDNAMES": return doc == null ? "" : string.Join("'", doc.RunningCommands);
                case "CVPORT": return (short)(doc == null || doc.Database.GetHeaderValue("TILEMODE") != "0" ? 2 : 1);
            }
            if (systemVariables.TryGetValue(name, out var v)) return v;
            throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.InvalidInput, "eInvalidInput: unknown system variable " + name);
        }

        public static void SetSystemVariable(string name, object value)
        {
            if (string.Equals(name, "CLAYER", StringComparison.OrdinalIgnoreCase))
            {
                var db = DocumentManager.MdiActiveDocument?.Database;
                var lt = (Autodesk.AutoCAD.DatabaseServices.LayerTable)db.LayerTableId.Target;
                db.Clayer = lt[Convert.ToString(value)];
                return;
            }
            if (string.Equals(name, "TILEMODE", StringComparison.OrdinalIgnoreCase))
            {
                DocumentManager.MdiActiveDocument?.Database.SetHeaderValue("TILEMODE", Convert.ToInt32(value) == 0 ? "0" : "1");
                RaiseSystemVariableChanged(name);
                return;
            }
            systemVariables[name] = value;
            RaiseSystemVariableChanged(name);
        }
    }
}
