// Stand-in for the host's multi-selection UI events (Bentley.EC.AbstractUI.MultiSelectedEvent and KeyMultiSelectedEvent),
// for 019's navigator roots: the application name and hook codes the events go out under, and the key event's
// selection control.
namespace Bentley.EC.AbstractUI
{
    public static class MultiSelectedEvent
    {
        public const string APPLICATION = "MultiSelectedEvent";

        public enum Codes
        {
            MultiSelect = 0,
            KeyMultiSelect = 1,
        }
    }

    public class KeyMultiSelectedEvent
    {
        public KeyMultiSelectedEvent(ISelectionControl selectionControl)
        {
            SelectionControl = selectionControl;
        }

        public ISelectionControl SelectionControl { get; }
    }
}
