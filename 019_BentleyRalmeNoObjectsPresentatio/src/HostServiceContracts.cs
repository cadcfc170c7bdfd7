// The host services the presentation library asks ServiceManager for, declared by no file of the part: written here
// from their callers (ObjectHandlerManager, InPlaceKeyInAction, ComplexManipulatorBase, EditActionSource,
// NavigatorControl).
using System.Drawing;
using Bentley.RalmeNo.Graphics;

namespace Bentley.RalmeNo.Objects.Presentation
{
    /// <summary>
    /// Where a key-in goes in the host's input queue.
    /// </summary>
    public enum InputQueuePosition
    {
        End = 1,
    }

    /// <summary>
    /// The host's input: key-ins sent, queued or journalled, and the cursor.
    /// </summary>
    public interface IInputManager
    {
        void SendKeyin(string keyin, InputQueuePosition position);
        void SendKeyinAsync(string keyin, InputQueuePosition position);
        void JournalKeyin(string keyin);
        IButtonEvent CursorPoint { get; }
    }

    /// <summary>
    /// The host's views: the active one, and sprites made from icons.
    /// </summary>
    public interface IViewManager
    {
        IViewport ActiveViewport { get; }
        ISprite CreateSpriteFromIcon(Icon icon);
    }
}
