// The sheet-set data classes (ECSO_*) are 067's, in PELTELIN.CADD.Civil3D.Core; the organizer helpers this part shares
// with the newer in-process organizer (MRUManager, BusyForm, ProjectValidator, UserControlMenu) are 215's.
global using PELTELIN.CADD.Civil3D.Core;
global using SheetSetOrganizerCore;
// The county table is 191's.
global using CountyData = PELTELIN.CADD.Common.Core.CountyData;
global using Counties = PELTELIN.CADD.Common.Core.Counties;
