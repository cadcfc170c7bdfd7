// Stand-in for the host's COM application object (Bentley.Interop.MicroStationDGN.Application). It carries the host's
// ProgId so that CreateObject/GetObject find it; every instance works on the one running stand-in host (HostRuntime).
using System.IO;
using System.Runtime.InteropServices;
using Bentley.Host;

namespace Bentley.Interop.MicroStationDGN
{
    [ComVisible(true), ProgId("MicroStationDGN.Application")]
    public partial class Application : global::MicroStationDGN.Application
    {
        public Workspace ActiveWorkspace { get; } = new Workspace();

        public CadInputQueue CadInputQueue { get; } = new CadInputQueue();

        private string caption = "ustation";

        /// <summary>The host window's title (printed when set).</summary>
        public string Caption
        {
            get { return caption; }
            set
            {
                caption = value;
                HostRuntime.Print("[Caption] " + value);
            }
        }

        public _MessageCenter MessageCenter { get; } = new _MessageCenter();

        /// <summary>Attaches the cell library (a design file whose models are cells) that cells are created from.</summary>
        public void AttachCellLibrary(string CellLibraryName, MsdConversionMode ConvertFromV7 = MsdConversionMode.Never)
        {
            HostRuntime.Keyin("attach library \"" + CellLibraryName + "\"");
        }

        /// <summary>A rotation by the angle (radians) about axis 0 (X), 1 (Y) or 2 (Z).</summary>
        public Matrix3d Matrix3dFromAxisAndRotationAngle(int Axis, double Radians)
        {
            double c = System.Math.Cos(Radians), s = System.Math.Sin(Radians);
            switch (Axis)
            {
                case 0: return new Matrix3d { RowX = new Point3d { X = 1 }, RowY = new Point3d { Y = c, Z = -s }, RowZ = new Point3d { Y = s, Z = c } };
                case 1: return new Matrix3d { RowX = new Point3d { X = c, Z = s }, RowY = new Point3d { Y = 1 }, RowZ = new Point3d { X = -s, Z = c } };
                default: return new Matrix3d { RowX = new Point3d { X = c, Y = -s }, RowY = new Point3d { X = s, Y = c }, RowZ = new Point3d { Z = 1 } };
            }
        }

        /// <summary>
        /// A cell element (not yet in a model) of the attached library's cell at the origin (master units of the active
        /// model), scaled by Scale's X and turned by the rotation's angle in plan.
        /// </summary>
        internal CellElement CreateCellElement2(string CellName, ref Point3d Origin, ref Point3d Scale, bool TrueScale, ref Matrix3d Rotation)
        {
            ModelData cell = Cells.Find(CellName);
            if (cell == null)
                throw new System.ArgumentException("Cell " + CellName + " not found");
            double uor = HostRuntime.ActiveModel == null ? 1 : HostRuntime.ActiveModel.UorPerMaster;
            double angle = System.Math.Atan2(Rotation.RowY.X, Rotation.RowX.X) * 180 / System.Math.PI;
            ElementData element = Cells.Create(cell, new Bentley.GeometryNET.DPoint3d(Origin.X * uor, Origin.Y * uor, Origin.Z * uor), Scale.X, angle);
            return (CellElement)Bentley.Host.Com.ElementObject.From(element);
        }

        internal CellElement CreateCellElement3(string CellName, ref Point3d Origin, bool TrueScale = true)
        {
            Point3d scale = new Point3d { X = 1, Y = 1, Z = 1 };
            Matrix3d rotation = Matrix3dFromAxisAndRotationAngle(2, 0);
            return CreateCellElement2(CellName, ref Origin, ref scale, TrueScale, ref rotation);
        }

        /// <summary>A line (not yet in a model) between two points in master units of the active model.</summary>
        internal LineElement CreateLineElement2(_Element Template, ref Point3d StartPoint, ref Point3d EndPoint)
        {
            double uor = HostRuntime.ActiveModel == null ? 1 : HostRuntime.ActiveModel.UorPerMaster;
            ElementData line = new ElementData { Type = "Line", Level = HostRuntime.ActiveLevel };
            line.Points.Add(new Bentley.GeometryNET.DPoint3d(StartPoint.X * uor, StartPoint.Y * uor, StartPoint.Z * uor));
            line.Points.Add(new Bentley.GeometryNET.DPoint3d(EndPoint.X * uor, EndPoint.Y * uor, EndPoint.Z * uor));
            return Bentley.Host.Com.SmartSolidObject.Symbology((LineElement)Bentley.Host.Com.ElementObject.From(line), Template);
        }

        /// <summary>A shared cell as CreateSharedCellElement2, its arguments passed by reference as COM callers may.</summary>
        internal SharedCellElement CreateSharedCellElement2(string CellName, ref Point3d Origin, ref Point3d Scale, bool TrueScale, ref Matrix3d Rotation)
        {
            return CreateSharedCellElement2(CellName, Origin, Scale, TrueScale, Rotation);
        }

        /// <summary>A shared cell (not yet in a model) of the attached library's cell, as CreateCellElement2.</summary>
        internal SharedCellElement CreateSharedCellElement2(string CellName, Point3d Origin, Point3d Scale, bool TrueScale, Matrix3d Rotation)
        {
            ElementData cell = ((Bentley.Host.Com.ElementObject)CreateCellElement2(CellName, ref Origin, ref Scale, TrueScale, ref Rotation)).Data;
            cell.Values["shared"] = "1";
            return (SharedCellElement)Bentley.Host.Com.ElementObject.From(cell);
        }

        public Matrix3d Matrix3dIdentity()
        {
            return Matrix3dFromAxisAndRotationAngle(2, 0);
        }

        /// <summary>The colour value meaning "by level".</summary>
        public int ByLevelColor()
        {
            return -1;
        }

        public LineStyle ByLevelLineStyle()
        {
            return new Bentley.Host.Com.LineStyleObject("ByLevel");
        }

        /// <summary>The weight value meaning "by level".</summary>
        public int ByLevelLineWeight()
        {
            return -1;
        }

        /// <summary>A rotation by the angle (radians, right hand) about the line from start to end.</summary>
        public Transform3d Transform3dFromLineAndRotationAngle(Point3d StartPoint, Point3d EndPoint, double Radians)
        {
            double ux = EndPoint.X - StartPoint.X, uy = EndPoint.Y - StartPoint.Y, uz = EndPoint.Z - StartPoint.Z;
            double length = System.Math.Sqrt(ux * ux + uy * uy + uz * uz);
            ux /= length; uy /= length; uz /= length;
            double c = System.Math.Cos(Radians), s = System.Math.Sin(Radians), t = 1 - c;
            double[] r =
            {
                t * ux * ux + c, t * ux * uy - s * uz, t * ux * uz + s * uy,
                t * ux * uy + s * uz, t * uy * uy + c, t * uy * uz - s * ux,
                t * ux * uz - s * uy, t * uy * uz + s * ux, t * uz * uz + c,
            };
            Point3d p = StartPoint;
            return new Transform3d
            {
                RowX = new Point3d { X = r[0], Y = r[1], Z = r[2] }, TranslationX = p.X - (r[0] * p.X + r[1] * p.Y + r[2] * p.Z),
                RowY = new Point3d { X = r[3], Y = r[4], Z = r[5] }, TranslationY = p.Y - (r[3] * p.X + r[4] * p.Y + r[5] * p.Z),
                RowZ = new Point3d { X = r[6], Y = r[7], Z = r[8] }, TranslationZ = p.Z - (r[6] * p.X + r[7] * p.Y + r[8] * p.Z),
            };
        }

        internal SmartSolid SmartSolid { get; } = new Bentley.Host.Com.SmartSolidObject();

        /// <summary>A transform moving by the point (no rotation); the point passed by value, as COM callers may.</summary>
        public Transform3d Transform3dFromPoint3d(Point3d Translation)
        {
            return Transform3dFromPoint3d(ref Translation);
        }

        /// <summary>A transform moving by the point (no rotation).</summary>
        public Transform3d Transform3dFromPoint3d(ref Point3d Translation)
        {
            return new Transform3d
            {
                RowX = new Point3d { X = 1 }, TranslationX = Translation.X,
                RowY = new Point3d { Y = 1 }, TranslationY = Translation.Y,
                RowZ = new Point3d { Z = 1 }, TranslationZ = Translation.Z,
            };
        }

        /// <summary>The active text style, dimension style, level and annotation scale setting.</summary>
        public Settings ActiveSettings { get; } = new Settings();

        private static double Uor
        {
            get { return HostRuntime.ActiveModel == null ? 1 : HostRuntime.ActiveModel.UorPerMaster; }
        }

        private static Bentley.GeometryNET.DPoint3d ToUor(Point3d point)
        {
            return new Bentley.GeometryNET.DPoint3d(point.X * Uor, point.Y * Uor, point.Z * Uor);
        }

        /// <summary>A shape (not yet in a model) through the vertices (master units), closed back to the first.</summary>
        internal ShapeElement CreateShapeElement1(_Element Template, Point3d[] Vertices, MsdFillMode FillMode = MsdFillMode.msdFillModeUseActive)
        {
            ElementData shape = new ElementData { Type = "Shape", Level = HostRuntime.ActiveLevel };
            foreach (Point3d vertex in Vertices)
                shape.Points.Add(ToUor(vertex));
            shape.Points.Add(ToUor(Vertices[0]));
            if (FillMode == MsdFillMode.msdFillModeFilled)
                shape.Values["fill"] = "0";
            return (ShapeElement)Bentley.Host.Com.ElementObject.From(shape);
        }

        /// <summary>A line string (a line for two points, not yet in a model) through the points in master units.</summary>
        internal LineElement CreateLineElement1(_Element Template, Point3d[] Vertices)
        {
            Point3d start = Vertices[0], end = Vertices[Vertices.Length - 1];
            LineElement line = CreateLineElement2(Template, ref start, ref end);
            ElementData data = ((Bentley.Host.Com.ElementObject)line).Data;
            data.Points.Clear();
            foreach (Point3d vertex in Vertices)
                data.Points.Add(ToUor(vertex));
            return line;
        }

        /// <summary>A text element (not yet in a model) at the origin in the active text style.</summary>
        public TextElement CreateTextElement1(_Element Template, string Text, ref Point3d Origin, ref Matrix3d Rotation)
        {
            ElementData text = new ElementData { Type = "Text", Level = HostRuntime.ActiveLevel };
            text.Points.Add(ToUor(Origin));
            text.Values[TextData.Key] = Text;
            Bentley.Host.Com.TextElementObject.SetStyle(text, ActiveSettings.TextStyle);
            return (TextElement)Bentley.Host.Com.ElementObject.From(text);
        }

        /// <summary>An empty text node (not yet in a model) at the origin in the active text style and node justification.</summary>
        public TextNodeElement CreateTextNodeElement1(_Element Template, ref Point3d Origin, ref Matrix3d Rotation)
        {
            ElementData node = new ElementData { Type = "TextNode", Level = HostRuntime.ActiveLevel };
            node.Points.Add(ToUor(Origin));
            Bentley.Host.Com.TextElementObject.SetStyle(node, ActiveSettings.TextStyle);
            node.Values["justification"] = ActiveSettings.TextStyle.NodeJustification.ToString();
            return (TextNodeElement)Bentley.Host.Com.ElementObject.From(node);
        }

        /// <summary>A dimension (not yet in a model) of the type, in the active dimension style, with no points yet.</summary>
        internal DimensionElement CreateDimensionElement1(_Element Template, ref Matrix3d Rotation, MsdDimType Type, View View = null)
        {
            ElementData dimension = new ElementData { Type = "Dimension", Level = HostRuntime.ActiveLevel };
            dimension.Values["dimtype"] = Type.ToString();
            if (ActiveSettings.DimensionStyle != null)
                dimension.Values["dimstyle"] = ActiveSettings.DimensionStyle.Name;
            return (DimensionElement)Bentley.Host.Com.ElementObject.From(dimension);
        }

        /// <summary>An area pattern of the attached cell library's cell, with its spacings, angle and scale.</summary>
        public Pattern CreateAreaPattern(double RowSpacing, double ColumnSpacing, double Angle, string CellName, double Scale)
        {
            if (Cells.Find(CellName) == null)
                throw new System.ArgumentException("Pattern cell " + CellName + " not found");
            return new Pattern { RowSpacing = RowSpacing, ColumnSpacing = ColumnSpacing, Angle = Angle, CellName = CellName, Scale = Scale };
        }

        /// <summary>Whether the host window shows (an automation client hides it); the stand-in has no window.</summary>
        public bool Visible { get; set; } = true;

        /// <summary>Ends the automation session: the active design file is closed.</summary>
        public void Quit()
        {
            HostRuntime.Activate(null);
            HostRuntime.Print("Quit");
        }

        global::MicroStationDGN.DesignFile global::MicroStationDGN._Application.OpenDesignFile(string DesignFileName, bool ReadOnly, global::MicroStationDGN.MsdV7Action V7Action)
        {
            return OpenDesignFile(DesignFileName, ReadOnly);
        }

        global::MicroStationDGN.PropertyHandler global::MicroStationDGN._Application.CreatePropertyHandler(object Object)
        {
            return CreatePropertyHandler(Object);
        }

        public ModelReference ActiveModelReference
        {
            get { return HostRuntime.ActiveModel == null ? null : new ModelReference(HostRuntime.ActiveModel); }
        }

        public CommandState CommandState { get; } = new Bentley.Host.Com.CommandStateObject();

        public DesignFile ActiveDesignFile
        {
            get { return HostRuntime.ActiveDesign == null ? null : new DesignFile(HostRuntime.ActiveDesign, false); }
        }

        /// <summary>
        /// Opens a design file as the active file (its first model active). The file that was active is written first,
        /// as the host writes changes to disk as they are made.
        /// </summary>
        public DesignFile OpenDesignFile(string DesignFileName, bool ReadOnly = false, MsdV7Action V7Action = MsdV7Action.AskUser)
        {
            if (HostRuntime.ActiveDesign != null && HostRuntime.ActiveDesign.Path != null)
                DesignFileFormat.Save(HostRuntime.ActiveDesign, HostRuntime.ActiveDesign.Path);
            HostRuntime.Activate(DesignFileFormat.Load(DesignFileName));
            HostRuntime.Print("Design file opened: " + HostRuntime.ActiveDesign.Path);
            return ActiveDesignFile;
        }

        /// <summary>
        /// Creates a design file from a seed (a copy of the seed written to the new name) and, unless Open is false, opens
        /// it as the active file; without a seed file the new file is a fresh one.
        /// </summary>
        public DesignFile CreateDesignFile(string SeedFile, string NewDesignFileName, bool Open = true)
        {
            DesignData design = File.Exists(SeedFile) ? DesignFileFormat.Load(SeedFile) : DesignData.CreateNew(NewDesignFileName);
            design.Path = Path.GetFullPath(NewDesignFileName);
            DesignFileFormat.Save(design, design.Path);
            return Open ? OpenDesignFile(design.Path, false) : new DesignFile(design, true);
        }

        /// <summary>The geographic coordinate system of this key name (a name in the host's coordinate system library).</summary>
        public GeographicCoordinateSystem CreateGCSFromKeyName(string KeyName)
        {
            return new GeographicCoordinateSystem(KeyName);
        }

        /// <summary>Opens a design file in the background (not as the active file); null when it cannot be read.</summary>
        public DesignFile OpenDesignFileForProgram(string DesignFileName, bool ReadOnly)
        {
            try
            {
                return new DesignFile(DesignFileFormat.Load(DesignFileName), true);
            }
            catch (IOException)
            {
                return null;
            }
            catch (InvalidDataException)
            {
                return null;
            }
            catch (System.UnauthorizedAccessException)
            {
                return null;
            }
        }

        global::MicroStationDGN.DesignFile global::MicroStationDGN.Application.OpenDesignFileForProgram(string DesignFileName, bool ReadOnly)
        {
            return OpenDesignFileForProgram(DesignFileName, ReadOnly);
        }

        global::MicroStationDGN.CadInputQueue global::MicroStationDGN.Application.CadInputQueue
        {
            get { return CadInputQueue; }
        }

        global::MicroStationDGN.ModelReference global::MicroStationDGN.Application.ActiveModelReference
        {
            get { return ActiveModelReference; }
        }

        global::MicroStationDGN.Workspace global::MicroStationDGN.Application.ActiveWorkspace
        {
            get { return ActiveWorkspace; }
        }

        global::MicroStationDGN.CommandState global::MicroStationDGN.Application.CommandState
        {
            get { return (global::MicroStationDGN.CommandState)CommandState; }
        }

        /// <summary>Sets a variable of a loaded host application; the stand-in has no such applications and prints it.</summary>
        public void SetCExpressionValue(string Expression, object NewValue, string MdlApplication = "")
        {
            HostRuntime.Print("[" + MdlApplication + "] " + Expression + " = " + NewValue);
            cExpressionValues[Expression] = NewValue;
        }

        public PropertyHandler CreatePropertyHandler(object Object)
        {
            return new PropertyHandler(Object);
        }
    }
}
