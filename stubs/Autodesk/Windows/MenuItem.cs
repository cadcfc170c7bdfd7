// Stand-in for Autodesk.AutoCAD.Windows.MenuItem: one item of a context menu extension; PerformClick runs it.
using System;
using System.Drawing;

namespace Autodesk.AutoCAD.Windows
{
    public class MenuItem
    {
        public MenuItem(string text) { Text = text; }
        public MenuItem(string text, Icon icon) { Text = text; Icon = icon; }
        public string Text { get; set; }
        public Icon Icon { get; set; }
        public bool Enabled { get; set; } = true;
        /// <summary>The items of this item's submenu.</summary>
        public System.Collections.Generic.List<MenuItem> MenuItems { get; } = new System.Collections.Generic.List<MenuItem>();
        public bool Visible { get; set; } = true;
        public event EventHandler Click;
        public void PerformClick() => Click?.Invoke(this, EventArgs.Empty);
    }
}
