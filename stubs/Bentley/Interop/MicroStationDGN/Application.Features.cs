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
            return (EllipseElement)Bentley.Host.Com.ElementObject.From(CircularArc(CircleCentre(Point1, Point2, Point3), Point1, 0, 360));
        }

        /// <summary>The centre of the circle through three points in plan, where the perpendicular bisectors of the chords
        /// meet (at the first point's elevation).</summary>
        private static Point3d CircleCentre(Point3d a, Point3d b, Point3d c)
        {
            double d = 2 * (a.X * (b.Y - c.Y) + b.X * (c.Y - a.Y) + c.X * (a.Y - b.Y));
            if (Math.Abs(d) < 1e-12)
                throw new ArgumentException("The three points lie on one line");
            double aa = a.X * a.X + a.Y * a.Y, bb = b.X * b.X + b.Y * b.Y, cc = c.X * c.X + c.Y * c.Y;
            return new Point3d { X = (aa * (b.Y - c.Y) + bb * (c.Y - a.Y) + cc * (a.Y - b.Y)) / d, Y = (aa * (c.X - b.X) + bb * (a.X - c.X) + cc * (b.X - a.X)) / d, Z = a.Z };
        }

        /// <summary>A circular arc's element about the centre through the point, from the start angle over the sweep
        /// (degrees; master units in, UORs kept).</summary>
        private static ElementData CircularArc(Point3d Centre, Point3d OnArc, double Start, double Sweep)
        {
            double radius = Math.Sqrt((OnArc.X - Centre.X) * (OnArc.X - Centre.X) + (OnArc.Y - Centre.Y) * (OnArc.Y - Centre.Y)) * Uor;
            ElementData arc = new ElementData { Type = "Arc", Level = HostRuntime.ActiveLevel };
            arc.Points.Add(ToUor(new Point3d { X = Centre.X, Y = Centre.Y, Z = OnArc.Z }));
            arc.SetNumber("Radius1", radius);
            arc.SetNumber("Radius2", radius);
            arc.SetNumber("Rotation", 0);
            arc.SetNumber("Start", Start);
            arc.SetNumber("Sweep", Sweep);
            return arc;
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
