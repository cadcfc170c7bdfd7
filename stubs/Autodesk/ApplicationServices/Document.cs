// Stand-in for Autodesk.AutoCAD.ApplicationServices.Document: an open drawing with its database and editor.
using System.Collections;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;

namespace Autodesk.AutoCAD.ApplicationServices
{
    public sealed partial class Document
    {
        internal Document(Database database, string name)
        {
            Database = database;
            Name = name;
            Editor = new Editor(this);
        }

        public Database Database { get; }
        public Editor Editor { get; }
        /// <summary>The document's graphics manager (off-screen devices and models).</summary>
        public Autodesk.AutoCAD.GraphicsSystem.Manager GraphicsManager { get; } = new Autodesk.AutoCAD.GraphicsSystem.Manager();
        /// <summary>The document's frame window.</summary>
        public Autodesk.AutoCAD.Windows.Window Window { get; } = new Autodesk.AutoCAD.Windows.Window();
        public TransactionManager TransactionManager => Database.TransactionManager;
        /// <summary>The drawing's file path (or "DrawingN.dwg" until saved).</summary>
        public string Name { get; internal set; }
        public bool IsReadOnly { get; internal set; }
        public bool IsActive => Core.Application.DocumentManager.MdiActiveDocument == this;
        public Hashtable UserData { get; } = new Hashtable();

        /// <summary>Lets a command write to a document opened read-only; the stand-in's documents are always writable.</summary>
        public void UpgradeDocOpen() { }
        public DocumentLock LockDocument() => new DocumentLock();
        public DocumentLock LockDocument(DocumentLockMode lockMode, string globalCommandName, string localCommandName, bool promptIfFails) => new DocumentLock();

        public event CommandEventHandler CommandWillStart;
        public event CommandEventHandler CommandEnded;
        public event CommandEventHandler CommandCancelled;
        /// <summary>Raised by the host as the drawing's file has been read (before plug-ins see the document).</summary>
        public event DrawingOpenEventHandler EndDwgOpen;

        /// <summary>The names of the commands running in this drawing (CMDNAMES), innermost last.</summary>
        internal readonly System.Collections.Generic.List<string> RunningCommands = new System.Collections.Generic.List<string>();

        internal void OnCommand(string globalCommandName, int stage)
        {
            if (stage == 0) RunningCommands.Add(globalCommandName);
            else RunningCommands.Remove(globalCommandName);
            var e = new CommandEventArgs(globalCommandName);
            (stage == 0 ? CommandWillStart : stage == 1 ? CommandEnded : CommandCancelled)?.Invoke(this, e);
        }

        /// <summary>Types the text on this drawing's command line once the running command has ended (a space or
        /// line break is Enter, Escape cancels).</summary>
        public void SendStringToExecute(string command, bool activate, bool wrapUpInactiveDoc, bool echoCommand)
            => AutodeskHost.HostSession.Post(this, command);

        public void CloseAndDiscard() => Core.Application.DocumentManager.Remove(this);

        public void CloseAndSave(string fileName)
        {
            Database.SaveAs(fileName, DwgVersion.Current);
            Core.Application.DocumentManager.Remove(this);
        }
    }
}
