using System.Runtime.CompilerServices;

// The add-in's tests drive its striping and item types as the panels do.
[assembly: InternalsVisibleTo("197_PavementMarkingTool.Tests")]
