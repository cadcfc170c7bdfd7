// Stand-in for the host's COM element objects (Bentley.Interop.MicroStationDGN.Element and its kinds), a view of one
// stand-in ElementData. Changes are held on the object until Rewrite writes them into the element.
using System.Collections.Generic;
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal class ElementObject : Element, global::MicroStationDGN.Element
    {
        protected ElementObject(ElementData data)
        {
            Data = data;
            Pending = new Dictionary<string, string>(data.Values);
        }

        internal ElementData Data { get; private set; }

        /// <summary>Makes the object stand for another element (the copy AddElement adds of an element already in a model).</summary>
        internal void Rebind(ElementData data)
        {
            Data = data;
            Pending.Clear();
            foreach (KeyValuePair<string, string> value in data.Values)
                Pending[value.Key] = value.Value;
            HeldPoints = null;
        }

        /// <summary>The element's points as changed through this object while it is in a model, written by Rewrite (null: none held).</summary>
        internal List<Bentley.GeometryNET.DPoint3d> HeldPoints { get; set; }

        /// <summary>A new element (in no model) as the object now stands: its held points and its values as changed.</summary>
        internal ElementData CopyAsChanged()
        {
            ElementData copy = new ElementData { Type = Data.Type, Level = Data.Level };
            copy.Points.AddRange(HeldPoints ?? Data.Points);
            foreach (KeyValuePair<string, string> value in Pending)
                copy.Values[value.Key] = value.Value;
            return copy;
        }

        /// <summary>A number value as changed through this object.</summary>
        internal double Held(string name)
        {
            string text;
            return Pending.TryGetValue(name, out text) ? double.Parse(text, System.Globalization.CultureInfo.InvariantCulture) : Data.Number(name);
        }

        /// <summary>The element's values as changed through this object, written by Rewrite.</summary>
        protected Dictionary<string, string> Pending { get; }

        /// <summary>The COM object for an element: a text element, a text node, or a plain element.</summary>
        internal static _Element From(ElementData data)
        {
            switch (data.Type)
            {
                case "Text": return new TextElementObject(data);
                case "TextNode": return new TextNodeElementObject(data);
                case "Cell": return data.Values.ContainsKey("shared") ? (_Element)new SharedCellElementObject(data) : new CellElementObject(data);
                case "Line":
                case "LineString": return new LineElementObject(data);
                case "ComplexShape": return new ComplexShapeElementObject(data);
                case "ComplexString": return new ComplexStringElementObject(data);
                case "Dimension": return new DimensionElementObject(data);
                case "Shape": return new ShapeElementObject(data);
                case "Arc": return data.Number("Sweep") >= 360 ? new EllipseElementObject(data) : new ArcElementObject(data);
                default: return new ElementObject(data);
            }
        }

        /// <summary>The stand-in's element type name for a COM element type.</summary>
        internal static string TypeName(MsdElementType type)
        {
            if (type == MsdElementType.msdElementTypeCellHeader) return "Cell";
            // The enumeration names some kinds twice: the host's own (msd…) name is the one used.
            string name = System.Array.Find(System.Enum.GetNames(typeof(MsdElementType)), n => n.StartsWith("msdElementType") && System.Enum.Parse(typeof(MsdElementType), n).Equals(type));
            return (name ?? type.ToString()).Replace("msdElementType", string.Empty);
        }

        public bool IsTextElement()
        {
            return Data.Type == "Text";
        }

        public bool IsShapeElement()
        {
            return this is ShapeElement;
        }

        public bool IsComplexShapeElement()
        {
            return this is ComplexShapeElement;
        }

        public bool IsEllipseElement()
        {
            return this is EllipseElement;
        }

        public EllipseElement AsEllipseElement()
        {
            return (EllipseElement)this;
        }

        public bool IsTextNodeElement()
        {
            return Data.Type == "TextNode";
        }

        public bool IsCellElement()
        {
            return Data.Type == "Cell";
        }

        public bool IsDimensionElement()
        {
            return Data.Type == "Dimension";
        }

        public bool IsLineElement()
        {
            return this is LineElement;
        }

        public LineElement AsLineElement()
        {
            return (LineElement)this;
        }

        public TextElement AsTextElement()
        {
            return (TextElement)this;
        }

        public TextNodeElement AsTextNodeElement()
        {
            return (TextNodeElement)this;
        }

        public CellElement AsCellElement()
        {
            return (CellElement)this;
        }

        /// <summary>The element as an application element (none of the stand-in's elements is one: null).</summary>
        public ApplicationElement AsApplicationElement()
        {
            return this as ApplicationElement;
        }

        public void Move(Point3d Offset)
        {
            Move(ref Offset);
        }

        public void RotateAboutZ(Point3d Pivot, double Radians)
        {
            RotateAboutZ(ref Pivot, Radians);
        }

        private const string XDataPrefix = "xdata:";

        /// <summary>The element's XData record of the application (its values kept as text), or null when it has none.</summary>
        public XDatum[] GetXData(string ApplicationName)
        {
            string record;
            if (!Data.Values.TryGetValue(XDataPrefix + ApplicationName, out record))
                return null;
            return System.Array.ConvertAll(record.Split('\u001e'), v => new XDatum { Type = MsdXDatumType.msdXDatumTypeString, Value = v });
        }

        public void SetXData(string ApplicationName, ref XDatum[] XData)
        {
            Set(XDataPrefix + ApplicationName, string.Join("\u001e", System.Array.ConvertAll(XData, d => System.Convert.ToString(d.Value, System.Globalization.CultureInfo.InvariantCulture))));
        }

        public void DeleteXData(string ApplicationName)
        {
            Data.Values.Remove(XDataPrefix + ApplicationName);
            Pending.Remove(XDataPrefix + ApplicationName);
        }

        /// <summary>Moves the element's points (master units), and a cell's recorded range and components with them.</summary>
        public void Move(ref Point3d Offset)
        {
            double uor = Data.Model == null ? (HostRuntime.ActiveModel == null ? 1 : HostRuntime.ActiveModel.UorPerMaster) : Data.Model.UorPerMaster;
            double dx = Offset.X * uor, dy = Offset.Y * uor, dz = Offset.Z * uor;
            MapPoints(p => new Bentley.GeometryNET.DPoint3d(p.X + dx, p.Y + dy, p.Z + dz));
        }

        /// <summary>Turns the element's points about the pivot (master units) in plan.</summary>
        public void RotateAboutZ(ref Point3d Pivot, double Radians)
        {
            double uor = Data.Model == null ? (HostRuntime.ActiveModel == null ? 1 : HostRuntime.ActiveModel.UorPerMaster) : Data.Model.UorPerMaster;
            double px = Pivot.X * uor, py = Pivot.Y * uor, c = System.Math.Cos(Radians), s = System.Math.Sin(Radians);
            MapPoints(p => new Bentley.GeometryNET.DPoint3d(px + (p.X - px) * c - (p.Y - py) * s, py + (p.X - px) * s + (p.Y - py) * c, p.Z));
            Set("angle", Data.Number("angle") + Radians * 180 / System.Math.PI);
        }

        /// <summary>Scales the element's points about the origin (master units).</summary>
        public void ScaleAll(ref Point3d Origin, double ScaleX, double ScaleY, double ScaleZ)
        {
            double uor = Data.Model == null ? (HostRuntime.ActiveModel == null ? 1 : HostRuntime.ActiveModel.UorPerMaster) : Data.Model.UorPerMaster;
            double ox = Origin.X * uor, oy = Origin.Y * uor, oz = Origin.Z * uor;
            MapPoints(p => new Bentley.GeometryNET.DPoint3d(ox + (p.X - ox) * ScaleX, oy + (p.Y - oy) * ScaleY, oz + (p.Z - oz) * ScaleZ));
            if (Data.Type == "Cell")
                Set("scale", (Data.Values.ContainsKey("scale") ? Data.Number("scale") : 1) * ScaleX);
        }

        /// <summary>Maps the element's points (UORs), its recorded range's corners and its components' points.</summary>
        internal virtual void MapPoints(System.Func<Bentley.GeometryNET.DPoint3d, Bentley.GeometryNET.DPoint3d> map)
        {
            for (int i = 0; i < Data.Points.Count; i++)
                Data.Points[i] = map(Data.Points[i]);
            string range;
            if (Data.Values.TryGetValue("range", out range))
            {
                double[] r = System.Array.ConvertAll(range.Split(','), v => double.Parse(v, System.Globalization.CultureInfo.InvariantCulture));
                Bentley.GeometryNET.DPoint3d low = map(new Bentley.GeometryNET.DPoint3d(r[0], r[1], 0)), high = map(new Bentley.GeometryNET.DPoint3d(r[2], r[3], 0));
                Set("range", string.Join(",", System.Array.ConvertAll(new[] { System.Math.Min(low.X, high.X), System.Math.Min(low.Y, high.Y), System.Math.Max(low.X, high.X), System.Math.Max(low.Y, high.Y) }, v => v.ToString("R", System.Globalization.CultureInfo.InvariantCulture))));
            }
        }

        public long ID
        {
            get { return Data.Model == null ? 0 : Data.Id; }
        }

        public long ID64
        {
            get { return ID; }
        }

        /// <summary>The graphic group number, kept in the element's "graphicGroup" value (written by Rewrite).</summary>
        public int GraphicGroup
        {
            get { string value; return Data.Values.TryGetValue("graphicGroup", out value) ? int.Parse(value, System.Globalization.CultureInfo.InvariantCulture) : 0; }
            set { Set("graphicGroup", value); }
        }

        /// <summary>Whether the element's model is attached to a model of the active file.</summary>
        public bool IsFromAttachment
        {
            get
            {
                return Data.Model != null && HostRuntime.ActiveDesign != null && System.Linq.Enumerable.Any(HostRuntime.ActiveDesign.Models,
                    m => System.Linq.Enumerable.Any(AttachmentData.Of(m), a => a.Design == Data.Model.Design));
            }
        }

        /// <summary>Whether the element is drawn highlighted (held on this object).</summary>
        public bool IsHighlighted { get; set; }

        /// <summary>Whether snaps find the element (kept on the element object; the stand-in has no snapping).</summary>
        public bool IsSnappable { get; set; } = true;

        /// <summary>The element's kind (msdElementType + the stand-in's type name; 0 when it has no such kind).</summary>
        public MsdElementType Type
        {
            get { MsdElementType type; return Data.Type == "Cell" ? MsdElementType.msdElementTypeCellHeader : System.Enum.TryParse("msdElementType" + Data.Type, out type) ? type : 0; }
        }

        /// <summary>The model holding the element (null while it is in no model).</summary>
        public ModelReference ModelReference
        {
            get { return Data.Model == null ? null : new ModelReference(Data.Model); }
        }

        public bool IsGraphical
        {
            get { return Data.Points.Count > 0; }
        }

        public bool IsLocked
        {
            get { return Data.Values.ContainsKey("locked"); }
            set
            {
                if (value) Set("locked", "1");
                else { Data.Values.Remove("locked"); Pending.Remove("locked"); }
            }
        }

        public long MdlElementDescrP(bool Rewrite = false)
        {
            throw new System.NotSupportedException("The stand-in host has no native element descriptors");
        }

        /// <summary>Sets a value on the element and on the changes held for Rewrite.</summary>
        internal void Set(string name, object value)
        {
            string text = value is double ? ((double)value).ToString("R", System.Globalization.CultureInfo.InvariantCulture) : value.ToString();
            Data.Values[name] = text;
            Pending[name] = text;
        }

        /// <summary>
        /// The element's extent in master units: a cell's recorded range, a text's box from its origin, height, width
        /// (a character each) and justification, else the box of its points.
        /// </summary>
        public Range3d Range
        {
            get
            {
                double uor = Data.Model == null ? (HostRuntime.ActiveModel == null ? 1 : HostRuntime.ActiveModel.UorPerMaster) : Data.Model.UorPerMaster;
                double xmin, ymin, xmax, ymax;
                string range;
                if (Data.Values.TryGetValue("range", out range))
                {
                    double[] r = System.Array.ConvertAll(range.Split(','), v => double.Parse(v, System.Globalization.CultureInfo.InvariantCulture));
                    xmin = r[0] / uor; ymin = r[1] / uor; xmax = r[2] / uor; ymax = r[3] / uor;
                }
                else if (Data.Type == "Text" || Data.Type == "TextNode")
                {
                    string[] lines = TextData.Lines(Data);
                    double width = Data.Number("width") * (lines.Length == 0 ? 0 : System.Linq.Enumerable.Max(lines, l => l.Length));
                    double height = Data.Number("height") * System.Math.Max(1, lines.Length) + Data.Number("linespacing") * System.Math.Max(0, lines.Length - 1);
                    string justification;
                    Data.Values.TryGetValue("justification", out justification);
                    justification = (justification ?? "LeftBottom").Replace("msdTextJustification", "");
                    double x = Data.Points[0].X / uor, y = Data.Points[0].Y / uor;
                    xmin = justification.StartsWith("Right") ? x - width : justification.StartsWith("Center") ? x - width / 2 : x;
                    ymin = justification.EndsWith("Top") ? y - height : justification.EndsWith("Bottom") ? y : y - height / 2;
                    xmax = xmin + width;
                    ymax = ymin + height;
                }
                else if (Data.Points.Count > 0)
                {
                    xmin = System.Linq.Enumerable.Min(Data.Points, p => p.X) / uor; ymin = System.Linq.Enumerable.Min(Data.Points, p => p.Y) / uor;
                    xmax = System.Linq.Enumerable.Max(Data.Points, p => p.X) / uor; ymax = System.Linq.Enumerable.Max(Data.Points, p => p.Y) / uor;
                }
                else
                    xmin = ymin = xmax = ymax = 0;
                return new Range3d { Low = new Point3d { X = xmin, Y = ymin }, High = new Point3d { X = xmax, Y = ymax } };
            }
        }

        public void Rewrite()
        {
            foreach (KeyValuePair<string, string> value in Pending)
                Data.Values[value.Key] = value.Value;
            if (HeldPoints != null)
            {
                Data.Points.Clear();
                Data.Points.AddRange(HeldPoints);
                HeldPoints = null;
            }
        }

        /// <summary>The element's level (a level of no file, or the Default level, while the element is in no model).</summary>
        public Level Level
        {
            get
            {
                DesignData design = Data.Model != null ? Data.Model.Design : HostRuntime.ActiveDesign;
                LevelData level = design == null ? null : design.FindLevel(Data.Level);
                return level == null ? null : new LevelObject(level);
            }
            set
            {
                if (value != null)
                    Data.Level = value.Name;
            }
        }

        /// <summary>The colour number (-1: by level).</summary>
        public int Color
        {
            get { return (int)Number("color"); }
            set { Data.SetNumber("color", value); }
        }

        public LineStyle LineStyle
        {
            get { string name; return new LineStyleObject(Data.Values.TryGetValue("style", out name) ? name : "0"); }
            set { if (value != null) Data.Values["style"] = value.Name; }
        }

        /// <summary>The line weight (-1: by level).</summary>
        public int LineWeight
        {
            get { return (int)Number("weight"); }
            set { Data.SetNumber("weight", value); }
        }

        public MsdElementClass Class
        {
            get { string name; MsdElementClass value; return Data.Values.TryGetValue("class", out name) && System.Enum.TryParse(name, out value) ? value : MsdElementClass.Primary; }
            set { Data.Values["class"] = value.ToString(); }
        }

        private double Number(string name)
        {
            return Data.Values.ContainsKey(name) ? Data.Number(name) : 0;
        }

        /// <summary>Called as the element is added to a model.</summary>
        internal virtual void AddedToModel()
        {
        }

        public void Redraw(MsdDrawingMode DrawMode = MsdDrawingMode.msdDrawingModeNormal)
        {
        }
    }
}
