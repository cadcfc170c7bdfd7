// Stand-in for the host's COM application object (Bentley.Interop.MicroStationDGN.Application), continued:
// ellipse and complex elements made from points, distances, the flood boundary, prompts and model-activate handlers.
using System;
using System.Linq;
using Bentley.Host;

namespace Bentley.Interop.MicroStationDGN
{
    public partial class Application
    {
        /// <summary>A full ellipse (not yet in a model) through three points of its circle (master units).</summary>
        internal EllipseElement CreateEllipseElement1(_Element Template, ref Point3d Point1, ref Point3d Point2, ref Point3d Point3, MsdFillMode FillMode = MsdFillMode.msdFillModeUseActive)
        {
            // The centre is where the perpendicular bisectors of the chords meet.
            double ax = Point1.X, ay = Point1.Y, bx = Point2.X, by = Point2.Y, cx = Point3.X, cy = Point3.Y;
            double d = 2 * (ax * (by - cy) + bx * (cy - ay) + cx * (ay - by));
            if (Math.Abs(d) < 1e-12)
                throw new ArgumentException("The three points lie on one line");
            double ux = ((ax * ax + ay * ay) * (by - cy) + (bx * bx + by * by) * (cy - ay) + (cx * cx + cy * cy) * (ay - by)) / d;
            double uy = ((ax * ax + ay * ay) * (cx - bx) + (bx * bx + by * by) * (ax - cx) + (cx * cx + cy * cy) * (bx - ax)) / d;
            double radius = Math.Sqrt((ax - ux) * (ax - ux) + (ay - uy) * (ay - uy)) * Uor;
            ElementData arc = new ElementData { Type = "Arc", Level = HostRuntime.ActiveLevel };
            arc.Points.Add(ToUor(new Point3d { X = ux, Y = uy, Z = Point1.Z }));
            arc.SetNumber("Radius1", radius);
            arc.SetNumber("Radius2", radius);
            arc.SetNumber("Rotation", 0);
            arc.SetNumber("Start", 0);
            arc.SetNumber("Sweep", 360);
            return (EllipseElement)Bentley.Host.Com.ElementObject.From(arc);
        }

        /// <summary>A complex string (not yet in a model) of the components' points, in order.</summary>
        internal ComplexStringElement CreateComplexStringElement1(ref ChainableElement[] Elements)
        {
            ElementData data = new ElementData { Type = "ComplexString", Level = HostRuntime.ActiveLevel };
            AddComponents(data, Elements);
            return (ComplexStringElement)Bentley.Host.Com.ElementObject.From(data);
        }

        /// <summary>A complex shape (not yet in a model) of the components' points, closed back to the first.</summary>
        internal ComplexShapeElement CreateComplexShapeElement1(ref ChainableElement[] Elements, MsdFillMode FillMode = MsdFillMode.msdFillModeUseActive)
        {
            ElementData data = new ElementData { Type = "ComplexShape", Level = HostRuntime.ActiveLevel };
            AddComponents(data, Elements);
            if (data.Points.Count > 0 && !data.Points[0].Equals(data.Points[data.Points.Count - 1]))
                data.Points.Add(data.Points[0]);
            if (FillMode == MsdFillMode.msdFillModeFilled)
                data.Values["fill"] = "0";
            return (ComplexShapeElement)Bentley.Host.Com.ElementObject.From(data);
        }

        private static void AddComponents(ElementData data, ChainableElement[] elements)
        {
            foreach (ChainableElement element in elements)
            {
                ElementData component = ((Bentley.Host.Com.ElementObject)element).Data;
                foreach (Bentley.GeometryNET.DPoint3d p in component.Points)
                    if (data.Points.Count == 0 || !data.Points[data.Points.Count - 1].Equals(p))
                        data.Points.Add(p);
                string components;
                data.Values["components"] = data.Values.TryGetValue("components", out components) ? components + "," + component.Type : component.Type;
            }
        }

        public double Point3dDistance(ref Point3d Point1, ref Point3d Point2)
        {
            double x = Point1.X - Point2.X, y = Point1.Y - Point2.Y, z = Point1.Z - Point2.Z;
            return Math.Sqrt(x * x + y * y + z * z);
        }

        /// <summary>
        /// The closed shape (not yet in a model) that the elements enclose around the point, ends within the gap
        /// tolerance (master units) taken as touching; null when they enclose no area there.
        /// </summary>
        internal Element GetFloodBoundary(ref Element[] Elements, object Reserved, ref Point3d Point, View View, bool LocateInteriorShapes, double GapTolerance, MsdFillMode FillMode)
        {
            Point3d point = Point;
            var corners = FloodBoundary.Find(Elements.Select(e => ((Bentley.Host.Com.ElementObject)e).Data), new Bentley.GeometryNET.DPoint3d(Point.X, Point.Y, 0), GapTolerance, Uor);
            if (corners == null) return null;
            return (Element)CreateShapeElement1(null, corners.Select(c => new Point3d { X = c.X, Y = c.Y, Z = point.Z }).ToArray(), FillMode);
        }

        public void ShowPrompt(string Prompt)
        {
            HostRuntime.Print("[Prompt] " + Prompt);
        }

        /// <summary>The handler hears before and after each model made active.</summary>
        public void AddModelActivateEventsHandler(IModelActivateEvents EventHandler)
        {
            ModelActivation.Handlers.Add(EventHandler);
        }
    }
}
