// Stand-in for the civil engine's native Bentley.Cif.GeometryModel.SDK::PointType enumeration (C++ namespace of the same path): values the
// managed SDK receives from the engine and casts to its own enumeration; the values themselves are the engine's.
namespace Bentley.Cif.GeometryModel.SDK
{
    public enum PointType : int
    {
    }
}
