// Stand-in for Autodesk.Windows.RibbonButton: a ribbon button with its command handler and parameter, help and
// layout. PerformClick (stand-in only) does what the ribbon does on a click: runs the handler with the button.
using System;
using System.Windows.Input;

namespace Autodesk.Windows
{
    public class RibbonButton : RibbonItem
    {
        public object CommandParameter { get; set; }
        public ICommand CommandHandler { get; set; }
        public Uri HelpSource { get; set; }
        public string HelpTopic { get; set; }
        /// <summary>The WPF orientation (System.Windows.Controls.Orientation) on the host; a plain object here (no WPF).</summary>
        public object Orientation { get; set; }

        public void PerformClick()
        {
            if (CommandHandler != null && CommandHandler.CanExecute(this)) CommandHandler.Execute(this);
        }
    }
}
