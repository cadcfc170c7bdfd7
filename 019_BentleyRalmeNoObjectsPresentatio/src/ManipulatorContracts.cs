// The manipulator contracts of the presentation library, declared by no file of the part: written here from their
// callers (ManipulatorContext, ManipulatorControl, ECPropertyControl, ComplexManipulatorBase, TransformManipulatorBase).
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.UI;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Graphics;

namespace Bentley.RalmeNo.Objects.Presentation
{
    /// <summary>
    /// What a manipulator control draws with: the purpose of the draw, the utilities, the geometry drawer and the view.
    /// ManipulatorContext is the implementation.
    /// </summary>
    public interface IManipulatorContext
    {
        ManipulatorDrawPurpose DrawPurpose { get; }
        IManipulatorUtils Utils { get; }
        IDrawGeom DrawGeom { get; }
        IViewport Viewport { get; }
    }

    /// <summary>
    /// The host side of the manipulators: sprites, colours and font, AccuDraw set-up and hit tests.
    /// </summary>
    public interface IManipulatorUtils
    {
        ISprite GetSprite(ManipulatorControlsSelectState selectedState, ManipulatorSprite sprite);
        void DrawSpriteOutline(IDrawGeom drawGeom, IViewport viewport, DPoint3d location, ISprite sprite);
        TransparentColor NormalManipulatorColor { get; }
        TransparentColor ReadOnlyManipulatorColor { get; }
        TransparentColor SelectedInPropertyPaneManipulatorColor { get; }
        TransparentColor SelectedManipulatorColor { get; }
        TransparentColor PassiveManipulatorColor { get; }
        double ManipulatorFontSize { get; }
        /// <summary>Sets AccuDraw up at origin for a manipulator drag (its two flags as the control gives them).</summary>
        void SetupForAccuDraw(bool enable, bool lockAxes, DPoint3d origin);
        bool IsInProximity(DPoint3d location, IButtonEvent ev);
        bool DoQvElemHitTest(QvElem element, IButtonEvent ev);
    }

    /// <summary>
    /// A manipulator of one object: the object, the property the property pane selected, whether the host's own
    /// manipulator is to be used.
    /// </summary>
    public interface IObjectManipulator
    {
        object ManipulatedObject { get; }
        void OnPropertySelectedChanged(IECPropertyValue propertyValue, ECEnumerablePropertyDescriptor enumerablePropertyDescriptor);
        bool GetHonorNativeManipulator();
    }

    /// <summary>
    /// The transform a transform manipulator is asked to apply.
    /// </summary>
    public interface ITransformInfo
    {
    }

    /// <summary>
    /// Outcome of a drag step.
    /// </summary>
    public enum DragErrorStatus
    {
        Success = 0,
        Error = 1,
    }

    /// <summary>
    /// Outcome of a transform manipulator's transform (no file names a value).
    /// </summary>
    public enum OnTransformStatus
    {
    }

    /// <summary>
    /// Whether the platform's own transform runs before a transform manipulator's.
    /// </summary>
    public enum OnPreTransformStatus
    {
        PreventDefaultAction = 1,
    }

    /// <summary>
    /// The manipulator sprites (icons) the host hands out, by id (the Dgn library maps 1 to 3 and 6 to 10; 0 is none); no file
    /// names a value.
    /// </summary>
    public enum ManipulatorSprite
    {
    }
}
