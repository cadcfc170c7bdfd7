// The parts that use the host's COM element interfaces kept internal to the stand-in without declaring them (181's
// GISSheetInfo, 039's CADDtoGISLevels, 090's QuataNex) see them, as EmbeddedInteropTypes.cs lets the declaring parts.
using System.Runtime.CompilerServices;

[assembly: InternalsVisibleTo("GISSheetInfo")]
[assembly: InternalsVisibleTo("CADDtoGISLevels")]
[assembly: InternalsVisibleTo("QuataNex")]
