// Stand-in for Autodesk.AutoCAD.Windows.ContextMenuExtension: a plug-in's items for the host's right-click menu.
using System.Collections.Generic;

namespace Autodesk.AutoCAD.Windows
{
    public class ContextMenuExtension
    {
        public string Title { get; set; }
        public List<MenuItem> MenuItems { get; } = new List<MenuItem>();
        /// <summary>Raised before the menu shows (OnPopup).</summary>
        public event System.EventHandler Popup;
        public void OnPopup() => Popup?.Invoke(this, System.EventArgs.Empty);
        public void Dispose() { }
    }
}
