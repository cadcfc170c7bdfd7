using System.Runtime.CompilerServices;

// The parts that carried their own copies of these internal classes use this one build of them.
[assembly: InternalsVisibleTo("BRIVABEX.Batch.net")]
[assembly: InternalsVisibleTo("Peltelin.Signals")]
[assembly: InternalsVisibleTo("Peltelin.Adhocs")]
[assembly: InternalsVisibleTo("Peltelin.TRNSport")]
[assembly: InternalsVisibleTo("RefTools.net")]
[assembly: InternalsVisibleTo("Peltelin.Landscape.net")]
[assembly: InternalsVisibleTo("Peltelin.XS")]
[assembly: InternalsVisibleTo("bradelio.ui")]
[assembly: InternalsVisibleTo("SheetInfo.net")]
[assembly: InternalsVisibleTo("SheetInfo")]
