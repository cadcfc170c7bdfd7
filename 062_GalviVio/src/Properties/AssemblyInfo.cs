using System.Runtime.CompilerServices;

// The takeoff command (209) opens its window on the engine and data classes built here.
[assembly: InternalsVisibleTo("QuantityTakeoffManagerCore")]
[assembly: InternalsVisibleTo("062_GalviVio.Tests")]
[assembly: InternalsVisibleTo("209_QuantityTakeoffManagerCore.Tests")]
