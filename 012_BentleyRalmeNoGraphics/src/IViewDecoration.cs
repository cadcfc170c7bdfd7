namespace Bentley.RalmeNo.Graphics
    {
    /// <summary>
    /// An interface for drawing decorations in a viewport
    /// </summary>
    public interface IViewDecoration
        {
        /// <summary>
        /// Draws the decoration in the viewport.
        /// </summary>
        /// <param name="viewport">The viewport.</param>
        /// <returns>The result of the drawing.</returns>
        bool DrawDecoration(IViewport viewport);
        }
    }
