// Stand-in for the civil engine's native Bentley.Cif.GeometryModel.SDK::PivotEdgeType enumeration (C++ namespace of the same path): values the
// managed SDK receives from the engine and casts to its own enumeration; the values themselves are the engine's.
namespace Bentley.Cif.GeometryModel.SDK
{
    public enum PivotEdgeType : int
    {
    }
}
