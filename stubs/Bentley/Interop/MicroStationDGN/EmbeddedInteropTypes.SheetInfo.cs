// 212_BRIVABEX's SheetInfo library (assembly SheetInfo.Connect) uses the host's COM element interfaces kept internal to
// the stand-in without declaring them: it sees them, as EmbeddedInteropTypes.NonDeclaring.cs lets 181 and others.
using System.Runtime.CompilerServices;

[assembly: InternalsVisibleTo("SheetInfo.Connect")]
