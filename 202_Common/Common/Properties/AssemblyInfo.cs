using System.Runtime.CompilerServices;

// LogUtility (099's copy) is declared without an access modifier; the four add-ins that share it call it.
[assembly: InternalsVisibleTo("BraviLia")]
[assembly: InternalsVisibleTo("PavementMarkingTool")]
[assembly: InternalsVisibleTo("PlaceCellGroupORD")]
[assembly: InternalsVisibleTo("Signals")]
