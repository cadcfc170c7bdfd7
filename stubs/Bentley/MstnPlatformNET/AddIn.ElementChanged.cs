// Stand-in for the host's element change notification of an add-in (Bentley.MstnPlatformNET.AddIn.ElementChangedEvent,
// its handler, arguments and change kinds): the event an add-in subscribes to. The stand-in's models keep no change
// journal, so it is not raised here.
using System;
using Bentley.DgnPlatformNET.Elements;

namespace Bentley.MstnPlatformNET
{
    public abstract partial class AddIn
    {
        public enum ChangeTrackKind
        {
            Add = 1,
            Delete = 2,
            Modify = 3,
            ModifyFence = 4,
            Undo = 5,
            Redo = 6,
        }

        public delegate void ElementChangedEventHandler(object sender, ElementChangedEventArgs eventArgs);

        /// <summary>One element change: its kind, the old element's native reference and the new element.</summary>
        public class ElementChangedEventArgs : EventArgs
        {
            public ElementChangedEventArgs(ChangeTrackKind change, IntPtr oldElementRef, Element newElement)
            {
                Change = change;
                OldElementRef = oldElementRef;
                NewElement = newElement;
            }

            public ChangeTrackKind Change { get; }
            public IntPtr OldElementRef { get; }
            public Element NewElement { get; }
        }

        public event ElementChangedEventHandler ElementChangedEvent;
    }
}
