// Stand-in for the host's COM application interface under the interop's older namespace (MicroStationDGN.Application);
// Bentley.Interop.MicroStationDGN.Application implements it, so both names reach the same stand-in object. It is the
// automation interface _Application as well.
namespace MicroStationDGN
{
    /// <summary>
    /// Its coclass is the stand-in's application class, so VB's `New MicroStationDGN.Application()` (and C#'s new) makes
    /// one, as the interop's coclass does.
    /// </summary>
    [System.Runtime.InteropServices.ComImport, System.Runtime.InteropServices.Guid("DD0B3F5A-E246-4944-A3F8-EB55FE7C8CAC"),
     System.Runtime.InteropServices.CoClass(typeof(Bentley.Interop.MicroStationDGN.Application))]
    public interface Application : _Application
    {
        DesignFile OpenDesignFileForProgram(string DesignFileName, bool ReadOnly);
        CadInputQueue CadInputQueue { get; }
        ModelReference ActiveModelReference { get; }
        Workspace ActiveWorkspace { get; }
        CommandState CommandState { get; }
        void SetCExpressionValue(string Expression, object NewValue, string MdlApplication = "");

        // What 222_SuperSection draws with (the design file and settings are the stand-in's COM objects themselves).
        Bentley.Interop.MicroStationDGN.DesignFile ActiveDesignFile { get; }
        Bentley.Interop.MicroStationDGN.Settings ActiveSettings { get; }
        Point3d Point3dFromXYZ(double X, double Y, double Z);
        Point3d Point3dZero();
        Matrix3d Matrix3dIdentity();
        Element CreateLineElement1(Element Template, ref Point3d[] Vertices);
        Element CreateLineElement2(Element Template, ref Point3d StartPoint, ref Point3d EndPoint);
        Element CreateShapeElement1(Element Template, ref Point3d[] Vertices, MsdFillMode FillMode = MsdFillMode.msdFillModeUseActive);
        Element CreateCellElement1(string CellName, ref Element[] Elements, ref Point3d Origin, bool IsPointCell = false);
        Element CreateCellElement2(string CellName, ref Point3d Origin, ref Point3d Scale, bool TrueScale, ref Matrix3d Rotation);
        Element CreateCellElement3(string CellName, ref Point3d Origin, bool TrueScale = true);
        TextNodeElement CreateTextNodeElement1(Element Template, ref Point3d Origin, ref Matrix3d Rotation);
        Element CreateDimensionElement1(Element Template, ref Matrix3d Rotation, MsdDimType Type, Bentley.Interop.MicroStationDGN.View View = null);
        Bentley.Interop.MicroStationDGN.Pattern CreateAreaPattern(double RowSpacing, double ColumnSpacing, double Angle, string CellName, double Scale);
        void AttachCellLibrary(string CellLibraryName, Bentley.Interop.MicroStationDGN.MsdConversionMode ConvertFromV7 = Bentley.Interop.MicroStationDGN.MsdConversionMode.Never);
        int ByLevelColor();
        Bentley.Interop.MicroStationDGN.LineStyle ByLevelLineStyle();
        int ByLevelLineWeight();
        void StartBusyCursor();
        void EndBusyCursor();
    }
}
