// Stand-in for Autodesk.Windows.RibbonButton: a ribbon button with its command handler and parameter, help and
// layout. PerformClick (stand-in only) does what the ribbon does on a click: runs the handler with the button.
using System;
using System.Windows.Input;

namespace Autodesk.Windows
{
    public class RibbonButton : RibbonItem
    {
        private object orientation;

        public object CommandParameter { get; set; }
        public ICommand CommandHandler { get; set; }
        public Uri HelpSource { get; set; }
        public string HelpTopic { get; set; }
        public System.Windows.Controls.Orientation Orientation
        {
            get => orientation == null ? System.Windows.Controls.Orientation.Horizontal : (System.Windows.Controls.Orientation)orientation;
            set => orientation = value;
        }

        public void PerformClick()
        {
            if (CommandHandler != null && CommandHandler.CanExecute(this)) CommandHandler.Execute(this);
        }
    }
}
