/*
 * Drawing surface for markers, line strings, open and filled shapes, text, arrows, arcs and
 * chain-header complexes, all placed with DPoint3d points. Text height and width can be read for
 * layout. A graphic handle can be read out, and content from an existing handle can be copied in.
 */
using System.Collections.Generic;
using Bentley.DgnPlatformNET.Elements;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.CadSystem.Interfaces
{
    public interface IGraphicDrawer
    {
        object GetGraphicHandle();

        void CopyHandleContent(object existingHandle);

        void DrawMarker(DPoint3d position, double size);

        void DrawLineString(DPoint3d[] points);

        void DrawFilledShape(DPoint3d[] points);

        void DrawShape(DPoint3d[] points);

        void DrawText(DPoint3d origin, double angle, string text);

        void DrawTextNode(DPoint3d origin, double angle, List<string> text);

        void DrawArrow( DPoint3d origin, double size, double angle );

        double GetTextHeight();

        double GetTextWidth();

        /// <summary>
        /// This overload places an arrow between two points, while the other one takes an origin, a
        /// size and an angle.
        /// </summary>
        void DrawArrow( DPoint3d startPoint, DPoint3d endPoint );

        void DrawArc( DPoint3d origin, double radius, double startAngle, double sweepAngle );

        void DrawComplex( ChainHeaderElement element );
    }
}
