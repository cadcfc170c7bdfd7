// The helper classes are internal, as in each part's copy; these parts' assemblies use them.
using System.Runtime.CompilerServices;

[assembly: InternalsVisibleTo("ClipPDF")]
[assembly: InternalsVisibleTo("KeyMapPdf")]
[assembly: InternalsVisibleTo("Peltelin.Features")]
[assembly: InternalsVisibleTo("Peltelin.LDM")]
