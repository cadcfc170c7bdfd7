// Stand-in for the host's COM reference attachment (Bentley.Interop.MicroStationDGN.Attachment): a view of one
// AttachmentData; its levels are the attached file's; display settings are kept in its Settings. As the host's
// attachment, it is also the model reference of the attached model (its elements are scanned through it).
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed class AttachmentObject : ModelReference, Attachment
    {
        internal AttachmentObject(AttachmentData data) : base(AttachedModel(data))
        {
            Data = data;
        }

        internal new AttachmentData Data { get; }

        /// <summary>The attached model: the named one, else the file's first; null when the file or model is missing.</summary>
        private static ModelData AttachedModel(AttachmentData data)
        {
            if (data.Design == null)
                return null;
            return string.IsNullOrEmpty(data.ModelName) ? System.Linq.Enumerable.FirstOrDefault(data.Design.Models) : data.Design.FindModel(data.ModelName);
        }

        public bool IsMissingFile
        {
            get { return Data.Design == null; }
        }

        public bool IsMissingModel
        {
            get { return AttachedModel(Data) == null; }
        }

        public string LogicalName
        {
            get { return Data.LogicalName; }
        }

        public new string Description
        {
            get { return Data.Description; }
        }

        public new DesignFile DesignFile
        {
            get { return new DesignFile(Data.Design, true); }
        }

        public new Levels Levels
        {
            get { return new LevelsObject(Data.Design); }
        }

        public bool ElementsVisible
        {
            get { return Data.ElementsVisible; }
            set { Data.ElementsVisible = value; }
        }

        public bool DisplayFlag
        {
            get { return Data.DisplayFlag; }
            set { Data.DisplayFlag = value; }
        }

        public string AttachName
        {
            get { return Data.Path; }
        }

        public string AttachModelName
        {
            get { return Data.ModelName ?? string.Empty; }
        }

        public Point3d MasterOrigin
        {
            get { return Data.MasterOrigin; }
        }

        public Point3d AttachmentOrigin
        {
            get { return Data.ReferenceOrigin; }
        }

        public bool IsTrueScale
        {
            get { return Data.TrueScale; }
        }

        public Matrix3d Rotation
        {
            get { return Get("Rotation", new Application().Matrix3dIdentity()); }
        }

        public int UpdateOrder { get { return Get("UpdateOrder", 0); } set { Set("UpdateOrder", value); } }
        public bool DisplayAsNested { get { return Get("DisplayAsNested", false); } set { Set("DisplayAsNested", value); } }
        public int NestLevel { get { return Get("NestLevel", 0); } set { Set("NestLevel", value); } }
        public MsdNestOverrides NestOverrides { get { return Get("NestOverrides", default(MsdNestOverrides)); } set { Set("NestOverrides", value); } }
        public MsdNewLevelDisplay NewLevelDisplay { get { return Get("NewLevelDisplay", default(MsdNewLevelDisplay)); } set { Set("NewLevelDisplay", value); } }
        public MsdGlobalLineStyleScale GlobalLineStyleScale { get { return Get("GlobalLineStyleScale", default(MsdGlobalLineStyleScale)); } set { Set("GlobalLineStyleScale", value); } }
        public bool IsHidden { get { return Get("IsHidden", false); } set { Set("IsHidden", value); } }
        public double ScaleFactor { get { return Get("ScaleFactor", 1.0); } set { Set("ScaleFactor", value); } }
        public MsdRenderingMode Presentation { get { return Get("Presentation", default(MsdRenderingMode)); } set { Set("Presentation", value); } }
        public string NamedGroup { get { return Get("NamedGroup", string.Empty); } set { Set("NamedGroup", value); } }
        public string RevisionNumber { get { return Get("RevisionNumber", string.Empty); } set { Set("RevisionNumber", value); } }
        public double Transparency { get { return Get("Transparency", 0.0); } set { Set("Transparency", value); } }
        public int DisplayPriority { get { return Get("DisplayPriority", 0); } set { Set("DisplayPriority", value); } }
        public bool ManipulateAsElement { get { return Get("ManipulateAsElement", false); } set { Set("ManipulateAsElement", value); } }
        public bool LineStylesScaled { get { return Get("LineStylesScaled", true); } set { Set("LineStylesScaled", value); } }
        public bool DisplaysRasterReferences { get { return Get("DisplaysRasterReferences", true); } set { Set("DisplaysRasterReferences", value); } }
        public bool UsesLights { get { return Get("UsesLights", false); } set { Set("UsesLights", value); } }
        public bool Plot3d { get { return Get("Plot3d", false); } set { Set("Plot3d", value); } }

        public new GeographicCoordinateSystem GetGCS(bool Reproject)
        {
            string keyName;
            return Data.Design != null && Data.Design.Properties.TryGetValue("GCS", out keyName) ? new GeographicCoordinateSystem(keyName) : null;
        }

        /// <summary>
        /// Gives the identity hash of the attachment's data, not the native model-reference pointer
        /// the host returns; it only tells attachments apart, and two may share a value.
        /// </summary>
        public int MdlModelRefP()
        {
            return System.Runtime.CompilerServices.RuntimeHelpers.GetHashCode(Data);
        }

        /// <summary>Turns the attachment's rotation (the origins stay).</summary>
        public void Rotate(Point3d Pivot, double AboutX, double AboutY, double AboutZ, View View)
        {
            // Pivot and View are ignored, so only the stored rotation changes, whereas the host
            // turns the attachment about the given pivot.
            Application application = new Application();
            Matrix3d m = Multiply(application.Matrix3dFromAxisAndRotationAngle(0, AboutX), Rotation);
            m = Multiply(application.Matrix3dFromAxisAndRotationAngle(1, AboutY), m);
            Set("Rotation", Multiply(application.Matrix3dFromAxisAndRotationAngle(2, AboutZ), m));
        }

        /// <summary>
        /// Empty here, while the host writes the attachment's changed settings to the design file;
        /// in this stub each setter already stores its value in the data.
        /// </summary>
        public void Rewrite()
        {
        }

        private T Get<T>(string name, T defaultValue)
        {
            object value;
            return Data.Settings.TryGetValue(name, out value) ? (T)value : defaultValue;
        }

        private void Set(string name, object value)
        {
            Data.Settings[name] = value;
        }

        private static Matrix3d Multiply(Matrix3d a, Matrix3d b)
        {
            return new Matrix3d { RowX = Row(a.RowX, b), RowY = Row(a.RowY, b), RowZ = Row(a.RowZ, b) };
        }

        private static Point3d Row(Point3d r, Matrix3d b)
        {
            return new Point3d
            {
                X = r.X * b.RowX.X + r.Y * b.RowY.X + r.Z * b.RowZ.X,
                Y = r.X * b.RowX.Y + r.Y * b.RowY.Y + r.Z * b.RowZ.Y,
                Z = r.X * b.RowX.Z + r.Y * b.RowY.Z + r.Z * b.RowZ.Z,
            };
        }
    }
}
