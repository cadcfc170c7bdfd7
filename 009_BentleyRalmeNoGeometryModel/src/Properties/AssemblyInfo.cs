using System.Runtime.CompilerServices;

// The part's tests build its schema factory, drive its superelevation rule and its centroid sums.
[assembly: InternalsVisibleTo("009_BentleyRalmeNoGeometryModel.Tests")]
