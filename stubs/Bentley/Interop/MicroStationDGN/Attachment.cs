// Stand-in for the host's COM reference attachment (Bentley.Interop.MicroStationDGN.Attachment): a design file
// attached to a model under a logical name, with its own levels' display, its origins and its display settings.
namespace Bentley.Interop.MicroStationDGN
{
    public interface Attachment
    {
        string LogicalName { get; }
        /// <summary>The attached model's name (as the model reference the host's attachment also is).</summary>
        string Name { get; set; }
        bool IsMissingFile { get; }
        bool IsMissingModel { get; }
        /// <summary>The attached model's elements the criteria accept.</summary>
        ElementEnumerator Scan(ElementScanCriteria ScanCriteria = null);
        string Description { get; }
        DesignFile DesignFile { get; }
        Levels Levels { get; }
        bool ElementsVisible { get; set; }
        bool DisplayFlag { get; set; }

        /// <summary>The attached file's path and the model of it shown.</summary>
        string AttachName { get; }
        string AttachModelName { get; }
        Point3d MasterOrigin { get; }
        Point3d AttachmentOrigin { get; }
        bool IsTrueScale { get; }
        Matrix3d Rotation { get; }
        int UpdateOrder { get; set; }
        bool DisplayAsNested { get; set; }
        int NestLevel { get; set; }
        MsdNestOverrides NestOverrides { get; set; }
        MsdNewLevelDisplay NewLevelDisplay { get; set; }
        MsdGlobalLineStyleScale GlobalLineStyleScale { get; set; }
        bool IsHidden { get; set; }
        double ScaleFactor { get; set; }
        MsdRenderingMode Presentation { get; set; }
        string NamedGroup { get; set; }
        string RevisionNumber { get; set; }
        double Transparency { get; set; }
        int DisplayPriority { get; set; }
        bool ManipulateAsElement { get; set; }
        bool LineStylesScaled { get; set; }
        bool DisplaysRasterReferences { get; set; }
        bool UsesLights { get; set; }
        bool Plot3d { get; set; }

        /// <summary>The attached file's geographic coordinate system; null when it has none.</summary>
        GeographicCoordinateSystem GetGCS(bool Reproject);

        /// <summary>The attachment's handle in the host's native API.</summary>
        int MdlModelRefP();

        /// <summary>Turns the attachment by the angles (radians) about X, Y and Z.</summary>
        void Rotate(Point3d Pivot, double AboutX, double AboutY, double AboutZ, View View);

        /// <summary>Writes the attachment's settings (the stand-in keeps them as they are set).</summary>
        void Rewrite();
    }
}
