/*
 * Exposes the current object space and events for object-space changes and finished undo or redo.
 * It also tests whether a given object space belongs to the active DGN.
 */
using System;

using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.CadSystem
{
    public interface IObjectSpaceManager
    {
        IObjectSpace ObjectSpace { get; }
        event ObjectSpaceChangeEventHandler ObjectSpaceChangeEvent;
        event EventHandler<UndoRedoFinishedEventArgs> UndoRedoFinished;
        bool IsObjectSpaceForActiveDGN(IObjectSpace objectSpace);
    }
}
