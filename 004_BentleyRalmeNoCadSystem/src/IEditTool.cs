/*
 * Contract for an interactive edit tool that is installed, either normally or for dragging, and
 * later exited. Its behaviour is supplied by assigning write-only handler properties for cleanup,
 * restart, reset and data buttons, motion, drag, mouse wheel, screen decoration and complex
 * dynamics. Because these properties have no getters, a caller that needs a handler again must
 * keep its own reference. The tool also drives element picking through locate criteria, the last
 * button event and the locate cursor.
 */
using Bentley.RalmeNo.Graphics;

namespace Bentley.RalmeNo.CadSystem
{
    public interface IEditTool
    {
        void Install();
        void InstallForDrag();
        void Exit();

        void BeginComplexDynamics();
        void StopComplexDynamics();

        void SetName( string name );



        // Properties
        ToolEventHandler CleanupEvent { set; }
        ToolEventHandler RestartCommandEvent { set; }
        ToolButtonEventHandler ResetButtonEvent { set; }
        ToolButtonEventHandler DataButtonEvent { set; }
        ToolButtonEventHandler ModelMotionEvent { set; }
        ToolButtonEventHandler ModelNoMotionEvent { set; }
        DecorateHandler DecorateScreenEvent { set; }
        ToolButtonEventHandler ModelMotionStoppedEvent { set; }
        ToolButtonEventHandler ModelStartDragEvent { set; }
        ToolButtonEventHandler ModelEndDragEvent { set; }
        ToolButtonEventHandler MouseWheelEvent { set; }
        ToolComplexDynamicsHandler ComplexDynamicsEvent { set; }

        //  Element and Object Picking.
        void BeginPickElement();
        void SetLocateCriteria( Graphics.LocateCriteria criteria );
        void ClearLocate();
        IButtonEvent GetLastButtonEvent();

        bool IsSingleShotMode { get; }

        void SetLocateCursor( bool enableLocate, CursorId Id );

        ModifierKeyTransitionEventHandler ModifierKeyTransitionEvent { set; }
    }
}
