// The parts that declare the host's COM element interfaces kept internal to the stand-in (Element, ShapeElement,
// ComplexShapeElement, EllipseElement, CellElement, Fence, LineElement, SharedCellElement, SmartSolid, SmartSolidElement)
// see them, as each part saw its own embedded copies.
using System.Runtime.CompilerServices;

[assembly: InternalsVisibleTo("BoxCulvertBuilder")]
[assembly: InternalsVisibleTo("CellSplatter")]
[assembly: InternalsVisibleTo("DrainageCellBuilder")]
[assembly: InternalsVisibleTo("TorsaLia")]
[assembly: InternalsVisibleTo("MSGeotechnicalTools")]
[assembly: InternalsVisibleTo("Peltelin.Features")]
[assembly: InternalsVisibleTo("ClipPDF")]
[assembly: InternalsVisibleTo("KeyMapPdf")]
[assembly: InternalsVisibleTo("CONNECTQCInspector")]
[assembly: InternalsVisibleTo("DalvoLor")]
[assembly: InternalsVisibleTo("Peltelin.TRNSport")]
[assembly: InternalsVisibleTo("PELTELIN.ClearELS")]
[assembly: InternalsVisibleTo("Peltelin.LDM")]
[assembly: InternalsVisibleTo("SignsAdminCommon")]
[assembly: InternalsVisibleTo("BrareLor")]
[assembly: InternalsVisibleTo("Common")]
[assembly: InternalsVisibleTo("Signals")]
[assembly: InternalsVisibleTo("PavementMarkingTool")]
[assembly: InternalsVisibleTo("PlaceCellGroupORD")]
[assembly: InternalsVisibleTo("PoleDataManager")]
[assembly: InternalsVisibleTo("ZalraDex")]
[assembly: InternalsVisibleTo("SyncXS")]
