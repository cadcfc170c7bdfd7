// The column selector (DataGridViewColumnSelector, compiled here from 214's folder in namespace SheetSetOrganizer)
// and this part's classes see each other.
global using SheetSetOrganizer;
global using SheetSetOrganizerCore;
// The window the SheetSetOrganizerCore command opens, which the forms and helpers reach as mainForm.
global using static SheetSetOrganizerCore.SheetSetOrganizerCore;
