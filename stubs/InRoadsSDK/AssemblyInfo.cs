// The native port's names are internal; only the SDK that points at them sees them.
using System.Runtime.CompilerServices;

[assembly: InternalsVisibleTo("Bentley.InRoads.Sdk")]
