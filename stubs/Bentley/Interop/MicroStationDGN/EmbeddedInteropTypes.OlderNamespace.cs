// The program 222_SuperSection (assembly SuperSection) drives the host through the interop's older namespace
// MicroStationDGN, whose element interfaces are the internal ones of this namespace seen under that name.
using System.Runtime.CompilerServices;

[assembly: InternalsVisibleTo("SuperSection")]
