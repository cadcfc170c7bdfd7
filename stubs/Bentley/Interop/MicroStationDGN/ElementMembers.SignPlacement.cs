// Stand-in for members of the host's COM interfaces that 099_BraviLia's sign placement calls and the stand-in's
// interfaces lack: _Element's ID64/AsTextElement/IsChainableElement (the enumerators hand out _Element), Element's
// Clone (a copy not in a model, with a made cell's components), Transform (its points, master units), chain tests and
// casts; a text node's Transform (by reference or value) and graphic group; a shape's RotateAboutZ and its crossings with another element in XY; the point of an element's path
// nearest a point (ProjectPointOnPerpendicular2); a level's element colour (the stand-in's levels keep none: 0);
// a model's PropagateAnnotationScale (the stand-in's elements keep no annotation scale: nothing changes); a view's
// ZoomAboutPoint; an attachment's reference-to-master transform (the move from its reference origin to its master
// origin); a scan criteria's graphic group (ElementCache.Scan honours it). Internal, as the interfaces they extend.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using Bentley.GeometryNET;
using Bentley.Host;
using Bentley.Host.Com;

namespace Bentley.Interop.MicroStationDGN
{
    internal static class ElementMembersSignPlacement
    {
        internal static readonly ConditionalWeakTable<ElementScanCriteria, object> graphicGroups = new ConditionalWeakTable<ElementScanCriteria, object>();

        extension(_Element element)
        {
            public long ID64 { get { return ((Element)element).ID64; } }
            public TextElement AsTextElement() { return ((Element)element).AsTextElement(); }
            public bool IsChainableElement() { return element is ChainableElement; }
        }

        extension(Element element)
        {
            public bool IsChainableElement() { return element is ChainableElement; }
            public ChainableElement AsChainableElement() { return (ChainableElement)element; }

            /// <summary>A copy of the element, in no model (a cell made from elements keeps copies of them).</summary>
            public Element Clone()
            {
                ElementData data = ((ElementObject)element).Data;
                ElementData copy = Copy(data);
                List<_Element> made;
                if (CellElementObject.Made.TryGetValue(data, out made))
                    CellElementObject.Made.Add(copy, made.Select(c => (_Element)((Element)c).Clone()).ToList());
                return (Element)ElementObject.From(copy);
            }

            /// <summary>Maps the element's points by the transform (master units).</summary>
            public void Transform(ref Transform3d Transform3d)
            {
                CellElement cell = element as CellElement;
                if (cell != null)
                {
                    cell.Transform(ref Transform3d);
                    return;
                }
                Map((ElementObject)element, Transform3d);
            }
        }

        extension(TextNodeElement node)
        {
            public void Transform(ref Transform3d Transform3d) { Map((ElementObject)node, Transform3d); }
            public void Transform<T>(T Transform3d) where T : struct { Map((ElementObject)node, (Transform3d)(object)Transform3d); }
            public int GraphicGroup { get { return ((Element)node).GraphicGroup; } set { ((Element)node).GraphicGroup = value; } }
        }

        extension(ShapeElement shape)
        {
            public void RotateAboutZ(ref Point3d Pivot, double Radians) { ((ElementObject)shape).RotateAboutZ(ref Pivot, Radians); }

            /// <summary>Where the shape's edges cross the other element's segments in XY (master units).</summary>
            public Point3d[] GetIntersectionPoints<T>(Element Element, T Matrix) where T : struct
            {
                List<DPoint3d> a = Path((ElementObject)shape), b = Path((ElementObject)Element);
                double uor = Uor(((ElementObject)shape).Data);
                var points = new List<Point3d>();
                for (int i = 1; i < a.Count; i++)
                    for (int j = 1; j < b.Count; j++)
                    {
                        DPoint3d p = a[i - 1], r = new DPoint3d(a[i].X - p.X, a[i].Y - p.Y, 0), q = b[j - 1], s = new DPoint3d(b[j].X - q.X, b[j].Y - q.Y, 0);
                        double denominator = r.X * s.Y - r.Y * s.X;
                        if (Math.Abs(denominator) < 1e-12)
                            continue;
                        double t = ((q.X - p.X) * s.Y - (q.Y - p.Y) * s.X) / denominator, u = ((q.X - p.X) * r.Y - (q.Y - p.Y) * r.X) / denominator;
                        if (t >= -1e-9 && t <= 1 + 1e-9 && u >= -1e-9 && u <= 1 + 1e-9)
                            points.Add(new Point3d { X = (p.X + t * r.X) / uor, Y = (p.Y + t * r.Y) / uor, Z = p.Z / uor });
                    }
                return points.ToArray();
            }
        }

        extension(IntersectableElement element)
        {
            /// <summary>The point of the element's path nearest the point in XY (master units).</summary>
            public Point3d ProjectPointOnPerpendicular2<TPoint, TMatrix>(TPoint Point, TMatrix Matrix) where TPoint : struct where TMatrix : struct
            {
                Point3d point = (Point3d)(object)Point;
                ElementObject data = (ElementObject)element;
                ArcElement arc = element as ArcElement;
                if (arc != null)
                {
                    Point3d c = arc.CenterPoint;
                    double angle = Math.Atan2(point.Y - c.Y, point.X - c.X);
                    return new Point3d { X = c.X + arc.PrimaryRadius * Math.Cos(angle), Y = c.Y + arc.PrimaryRadius * Math.Sin(angle), Z = c.Z };
                }
                double uor = Uor(data.Data);
                List<DPoint3d> path = Path(data);
                DPoint3d p = new DPoint3d(point.X * uor, point.Y * uor, point.Z * uor), best = path.Count > 0 ? path[0] : p;
                double bestDistance = double.MaxValue;
                for (int i = 1; i < path.Count; i++)
                {
                    DPoint3d a = path[i - 1], b = path[i];
                    double dx = b.X - a.X, dy = b.Y - a.Y, lengthSquared = dx * dx + dy * dy;
                    double t = lengthSquared == 0 ? 0 : Math.Max(0, Math.Min(1, ((p.X - a.X) * dx + (p.Y - a.Y) * dy) / lengthSquared));
                    DPoint3d foot = new DPoint3d(a.X + t * dx, a.Y + t * dy, a.Z + t * (b.Z - a.Z));
                    double distance = (foot.X - p.X) * (foot.X - p.X) + (foot.Y - p.Y) * (foot.Y - p.Y);
                    if (distance < bestDistance)
                    {
                        bestDistance = distance;
                        best = foot;
                    }
                }
                return new Point3d { X = best.X / uor, Y = best.Y / uor, Z = best.Z / uor };
            }
        }

        extension(Level level)
        {
            public int ElementColor { get { return 0; } }
        }

        extension(ModelReference model)
        {
            public void PropagateAnnotationScale() { }
        }

        extension(View view)
        {
            /// <summary>Centres the view on the point, its extents multiplied by the factor.</summary>
            public void ZoomAboutPoint(ref Point3d ZoomPoint, double ZoomFactor)
            {
                Point3d extents = view.Extents;
                extents = new Point3d { X = extents.X * ZoomFactor, Y = extents.Y * ZoomFactor, Z = extents.Z * ZoomFactor };
                view.Extents = extents;
                view.Origin = new Point3d { X = ZoomPoint.X - extents.X / 2, Y = ZoomPoint.Y - extents.Y / 2, Z = ZoomPoint.Z - extents.Z / 2 };
            }
        }

        extension(Attachment attachment)
        {
            public Transform3d GetReferenceToMasterTransform()
            {
                AttachmentData data = ((AttachmentObject)attachment).Data;
                return new Transform3d
                {
                    RowX = new Point3d { X = 1 }, TranslationX = data.MasterOrigin.X - data.ReferenceOrigin.X,
                    RowY = new Point3d { Y = 1 }, TranslationY = data.MasterOrigin.Y - data.ReferenceOrigin.Y,
                    RowZ = new Point3d { Z = 1 }, TranslationZ = data.MasterOrigin.Z - data.ReferenceOrigin.Z,
                };
            }
        }

        extension(ElementScanCriteria criteria)
        {
            public void IncludeOnlyGraphicGroup(int GraphicGroupNumber)
            {
                graphicGroups.Remove(criteria);
                graphicGroups.Add(criteria, GraphicGroupNumber);
            }
        }

        private static ElementData Copy(ElementData data)
        {
            ElementData copy = new ElementData { Type = data.Type, Level = data.Level };
            copy.Points.AddRange(data.Points);
            foreach (KeyValuePair<string, string> value in data.Values)
                copy.Values[value.Key] = value.Value;
            return copy;
        }

        private static void Map(ElementObject element, Transform3d t)
        {
            double uor = Uor(element.Data);
            element.MapPoints(p =>
            {
                double x = p.X / uor, y = p.Y / uor, z = p.Z / uor;
                return new DPoint3d((t.RowX.X * x + t.RowX.Y * y + t.RowX.Z * z + t.TranslationX) * uor,
                    (t.RowY.X * x + t.RowY.Y * y + t.RowY.Z * z + t.TranslationY) * uor,
                    (t.RowZ.X * x + t.RowZ.Y * y + t.RowZ.Z * z + t.TranslationZ) * uor);
            });
        }

        /// <summary>The element's points in UORs, closed back to the first for a shape.</summary>
        private static List<DPoint3d> Path(ElementObject element)
        {
            List<DPoint3d> points = element.Data.Points.ToList();
            if ((element is ShapeElement || element is ComplexShapeElement) && points.Count > 1 && !points[0].Equals(points[points.Count - 1]))
                points.Add(points[0]);
            return points;
        }

        private static double Uor(ElementData data)
        {
            return data.Model == null ? (HostRuntime.ActiveModel == null ? 1 : HostRuntime.ActiveModel.UorPerMaster) : data.Model.UorPerMaster;
        }
    }
}
