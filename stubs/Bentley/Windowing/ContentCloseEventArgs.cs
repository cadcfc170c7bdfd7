// Stand-in for the arguments of a docked window's close query (Bentley.Windowing.ContentCloseEventArgs): whether the
// user closed it, and the action the handler chooses.
using System;

namespace Bentley.Windowing
{
    public class ContentCloseEventArgs : EventArgs
    {
        public ContentCloseEventArgs(bool userAction)
        {
            UserAction = userAction;
        }

        public bool UserAction { get; }

        public ContentCloseAction CloseAction { get; set; } = ContentCloseAction.Dispose;
    }
}
