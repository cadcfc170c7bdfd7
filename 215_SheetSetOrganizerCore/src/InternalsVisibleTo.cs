// The older organizer program (214) makes the column selector built here (an internal class of the file both parts
// share, compiled once, in this assembly).
[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("SheetSetOrganizer")]
