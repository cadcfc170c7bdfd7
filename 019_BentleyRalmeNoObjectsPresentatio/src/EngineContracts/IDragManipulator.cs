// Stand-in for the civil engine's drag manipulator contract (declared by no part): the steps the CAD layer's
// manipulation tool takes with a manipulator (controls, selection, drag). Compiled with this library because it names its own
// types; ComplexManipulatorBase implements it.
using System.Windows.Forms;
using Bentley.RalmeNo.Graphics;

namespace Bentley.RalmeNo.Objects.Presentation
{
    public interface IDragManipulator
    {
        void LeaveObjectSpaceOwnership();
        void OnDraw(IViewport vp);
        void OnCleanupControls();
        bool OnCreateControls(IManipulatorUtils utils);
        bool OnSelectControl(IButtonEvent ev);
        bool OnMultiSelectControls(IButtonEvent ev, SelectionMode mode);
        bool HasSelectedControls();
        string OnGetDescription();
        bool OnSetupDrag(IButtonEvent ev);
        void OnStartDrag(IButtonEvent ev);
        DragErrorStatus OnDrag(IButtonEvent ev);
        void OnCancelDrag(IButtonEvent ev);
        DragErrorStatus OnEndDrag(IButtonEvent ev);
        void OnDragModifierKeyTransition(bool wentDown, int key);
        bool OnRightClick(IButtonEvent ev);
    }
}
