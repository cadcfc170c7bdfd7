using System.Runtime.CompilerServices;

// The presentation library reaches the engine's object space and relationship descriptors in its navigator tree.
[assembly: InternalsVisibleTo("Bentley.RalmeNo.Objects.Presentation")]
