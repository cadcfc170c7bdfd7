using Bentley.RalmeNo.Graphics;

namespace Bentley.RalmeNo.CadSystem
{
    /// <summary>  Describes a selection of something, extending the properties of ObjectKey through IDisplayPath </summary>
    public interface ISelectionPath : IDisplayPath, IViewLocatedObjectKeyHolder
    {
        /// <summary>  The view that was valid when this path was created. </summary>
        IViewport Viewport { get; }
    }
}
