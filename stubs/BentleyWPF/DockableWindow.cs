// Stand-in for the host's WPF dockable window (Bentley.MstnPlatformNET.WPF.DockableWindow): a WPF window an add-in
// attaches to itself under a name and default size; here it is a plain window that never docks (the docking hooks
// are there to be overridden and are not raised).
using System;
using System.Windows;

namespace Bentley.MstnPlatformNET.WPF
{
    public class DockableWindow : Window
    {
        public AddIn AttachedAddIn { get; private set; }
        public string WindowName { get; private set; }

        public void Attach(AddIn addIn, string windowName, System.Drawing.Size defaultSize)
        {
            AttachedAddIn = addIn;
            WindowName = windowName;
            Width = defaultSize.Width;
            Height = defaultSize.Height;
        }

        public void Detach()
        {
            AttachedAddIn = null;
        }

        protected virtual void OnDocking(DockEventArgs e) { }
        protected virtual void OnDocked(DockEventArgs e) { }
        protected virtual void OnUndocking(EventArgs e) { }
        protected virtual void OnUndocked(EventArgs e) { }
    }
}
