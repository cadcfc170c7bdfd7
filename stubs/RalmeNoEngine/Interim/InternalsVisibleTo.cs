// The interim stand-ins of this folder are internal: only the SDK facade (010, assembly Bentley.RalmeNo.SDK) sees them.
[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("Bentley.RalmeNo.SDK")]
