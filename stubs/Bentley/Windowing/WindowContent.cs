// Stand-in for a docked window of the host (Bentley.Windowing.WindowContent): the add-in's form shown as a floating
// window of its own. Closing asks ContentCloseQuery first: Hide keeps the form for showing again, Cancel keeps it
// open, Dispose closes it.
using System.Windows.Forms;

namespace Bentley.Windowing
{
    public class WindowContent
    {
        private readonly Form form;

        internal WindowContent(Form form, string caption)
        {
            this.form = form;
            Caption = caption;
        }

        public bool CanDockHorizontally { get; set; } = true;
        public bool CanDockVertically { get; set; } = true;
        public bool CanDockInCenter { get; set; } = true;
        public bool CanRollUpFloating { get; set; } = true;

        public string Caption
        {
            get { return form.Text; }
            set { form.Text = value; }
        }

        /// <summary>The window that holds the form while it floats: the form itself here.</summary>
        public Form FloatingHostForm
        {
            get { return form; }
        }

        public event ContentCloseEventHandler ContentCloseQuery;

        public void Show()
        {
            form.Show();
        }

        public void Hide()
        {
            form.Hide();
        }

        /// <summary>Closes the window as the user's close button does when userAction is true.</summary>
        public void Close(bool userAction = false)
        {
            ContentCloseEventArgs e = new ContentCloseEventArgs(userAction);
            ContentCloseQuery?.Invoke(this, e);
            if (e.CloseAction == ContentCloseAction.Hide)
                form.Hide();
            else if (e.CloseAction == ContentCloseAction.Dispose)
                form.Close();
        }
    }
}
