using System.Collections.Generic;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.Civil.DatabaseServices;
using Curve = Autodesk.AutoCAD.DatabaseServices.Curve;
using Polyline = Autodesk.AutoCAD.DatabaseServices.Polyline;

namespace PELTELIN.Autodesk.Civil3D.QTOLibrary
{
    // The other half of ViewFrameGroupInfo: the plan geometry of view frames and match lines, read from the
    // objects' exploded outlines.
    public partial class ViewFrameGroupInfo
    {
        /// <summary>
        /// The frame's four corners in outline order (the order LoadViewFrameGroups and the clipping boundary rely
        /// on), from the closed polyline the frame explodes into.
        /// </summary>
        List<Point2d> GetViewFrameVertices(ViewFrame viewFrame)
        {
            var vertices = new List<Point2d>();
            var ents = new DBObjectCollection();
            viewFrame.Explode(ents);
            foreach (DBObject ent in ents)
            {
                if (ent is Polyline outline && vertices.Count == 0)
                {
                    for (var i = 0; i < outline.NumberOfVertices; i++)
                        vertices.Add(outline.GetPoint2dAt(i));
                }
                ent.Dispose();
            }
            return vertices;
        }

        /// <summary>The match line's start and end points, from the curve it explodes into.</summary>
        List<Point2d> GetMatchLineVertices(MatchLine matchLine)
        {
            var vertices = new List<Point2d>();
            var ents = new DBObjectCollection();
            matchLine.Explode(ents);
            foreach (DBObject ent in ents)
            {
                if (ent is Curve curve && vertices.Count == 0)
                {
                    vertices.Add(new Point2d(curve.StartPoint.X, curve.StartPoint.Y));
                    vertices.Add(new Point2d(curve.EndPoint.X, curve.EndPoint.Y));
                }
                ent.Dispose();
            }
            return vertices;
        }
    }
}
