/*
 * A single-instance WPF dockable window that shows a MainAssembly panel. OpenWindow creates and
 * shows a window only when the static field is empty. OnClosed detaches the window from the add-in
 * and clears that field, so the next OpenWindow builds a fresh window. CloseWindow closes the held
 * window if there is one. The other overrides only pass to their base handlers.
 */
using Bentley.MstnPlatformNET.WPF;
using Bentley.Windowing;
using System;
using System.ComponentModel;
using System.Windows.Controls;

namespace BraviLia
{
    internal class MyDockForm : DockableWindow
    {
        private static MyDockForm s_Window;

        public MyDockForm()
        {
            var ma = new MainAssembly();
            Content = ma;
            Title = "Dockable Window";

            // The window attaches to the add-in instance under the id "WPFSampleDock" with an
            // initial size of 100 by 100.
            Attach(SignsApp.Instance(), "WPFSampleDock", new System.Drawing.Size(100, 100));
        }

        protected override void OnClosed(EventArgs e)
        {
            base.OnClosed(e);
            Detach();

            // Clearing the field after Detach is what lets OpenWindow create a new window later.
            s_Window = null;
        }

        private void ContentCloseQueryHandler(object sender, ContentCloseEventArgs e)
        {

        }

        protected override void OnClosing(CancelEventArgs e)
        {
            base.OnClosing(e);
        }

        protected override void OnActivated(EventArgs e)
        {
            base.OnActivated(e);
        }

        protected override void OnDeactivated(EventArgs e)
        {
            base.OnDeactivated(e);
        }

        protected override void OnDocking(DockEventArgs e)
        {
            base.OnDocking(e);
        }

        protected override void OnDocked(DockEventArgs e)
        {
            base.OnDocked(e);
        }

        protected override void OnUndocking(EventArgs e)
        {
            base.OnUndocking(e);
        }

        protected override void OnUndocked(EventArgs e)
        {
            base.OnUndocked(e);
        }

        public static void OpenWindow()
        {
            if (s_Window == null)
            {
                s_Window = new MyDockForm();
                s_Window.Show();
            }
        }

        public static void CloseWindow()
        {
            if (s_Window != null)
            {
                s_Window.Close();
            }
        }
    }
}
