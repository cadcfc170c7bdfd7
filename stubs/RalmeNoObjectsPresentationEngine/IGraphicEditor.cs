// Stand-in for the civil engine's graphic editor contract (Bentley.RalmeNo.Objects.IGraphicEditor; declared by no
// part), handed to 019's ObjectHandlerManager.Initialize by the CAD layer: dynamics, fitting views, redraw.
using System.Collections;
using Bentley.RalmeNo.Graphics;

namespace Bentley.RalmeNo.Objects
{
    public interface IGraphicEditor
    {
        /// <summary>Draws the given EC instances as dynamics in the viewport.</summary>
        void DrawDynamics(IEnumerator instances, IViewport viewport);
        void FitViewsToObject(ObjectKey key);
        void FitViewToObject(IViewport viewport, ObjectKey key);
        void ReDraw(ObjectKey key);
    }
}
