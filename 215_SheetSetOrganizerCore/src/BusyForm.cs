using System;
using System.Threading;
using System.Windows.Forms;

namespace SheetSetOrganizerCore
{
    /// <summary>
    /// Shows a "please wait" window (BusyFormWindow) on a thread of its own while the caller works. Setting
    /// DisplayText, ShowProgressBar or Progress signals UpdateEvent, which the window polls; Dispose signals
    /// CloseEvent and the window closes.
    /// </summary>
    public class BusyForm : IDisposable
    {
        private readonly Thread windowThread;
        private string displayText;
        private bool showProgressBar;
        private int progress;
        private bool disposed;

        public BusyForm(string displayText)
        {
            this.displayText = displayText;
            UpdateEvent.Set();
            windowThread = new Thread(() =>
            {
                using (BusyFormWindow window = new BusyFormWindow { FormOwner = this, DisplayText = displayText })
                    Application.Run(window);
            });
            windowThread.IsBackground = true;
            windowThread.SetApartmentState(ApartmentState.STA);
            windowThread.Start();
        }

        public EventWaitHandle CloseEvent { get; } = new ManualResetEvent(false);

        public EventWaitHandle UpdateEvent { get; } = new AutoResetEvent(false);

        public string DisplayText
        {
            get { return displayText; }
            set { displayText = value; UpdateEvent.Set(); }
        }

        public bool ShowProgressBar
        {
            get { return showProgressBar; }
            set { showProgressBar = value; UpdateEvent.Set(); }
        }

        public int Progress
        {
            get { return progress; }
            set { progress = value; UpdateEvent.Set(); }
        }

        public void Dispose()
        {
            if (disposed) return;
            disposed = true;
            CloseEvent.Set();
            windowThread.Join(5000);
        }
    }
}
