// The coordinate system engine's global native names are internal to each assembly; the stand-in shows them only to
// the coordinate system picker that points at them.
using System.Runtime.CompilerServices;

[assembly: InternalsVisibleTo("Bentley.GeoCoordinatesNET")]
