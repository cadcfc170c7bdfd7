using System;
using System.Drawing;
using System.Windows.Forms;

namespace APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels
{
    /// <summary>
    /// The base of the toolbar editor's document panels, MenuEditorPanel and ButtonEditorPanel (declared nowhere;
    /// written from ToolbarPanel's calls and the panels' overrides): the document's path, its tab, which editor it is,
    /// and the file commands each panel overrides.
    /// </summary>
    internal class _EditorPanel : UserControl
    {
        /// <summary>The document's file path ("" for a new, unsaved document).</summary>
        internal string DocPath = "";

        /// <summary>The document as loaded or last saved, and the UI root folder its images are read from.</summary>
        internal System.Xml.XmlDocument Doc;
        internal string DocRootPath = "";

        /// <summary>The tree view's XML when the document was loaded or saved (IsModified compares against it).</summary>
        internal string SavedTreeViewXml = "";

        /// <summary>The toolbar editor's tab that shows this panel.</summary>
        internal DevComponents.DotNetBar.TabItem TabItem;

        internal bool IsMenuEditor = false;
        internal bool IsButtonEditor = false;

        internal virtual bool IsModified() { return false; }

        internal virtual void FileNew() { }

        internal virtual void FileOpen() { }

        internal virtual void FileSave() { }

        internal virtual void FileSaveAs() { }

        internal virtual void SynchTreeView() { }

        /// <summary>The document's image for its tab (none unless the panel gives one).</summary>
        internal virtual Image GetImage() { return null; }
    }
}
