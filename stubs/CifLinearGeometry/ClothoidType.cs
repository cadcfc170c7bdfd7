// Stand-in for the civil engine's native clothoid kind enumeration (Bentley.Cif.LinearGeometry.ClothoidType): the
// values the managed geometry names.
namespace Bentley.Cif.LinearGeometry
{
    public enum ClothoidType
    {
        Normal = 0,
        Default = 0,
        Bearing,
        BienenfeldType2,
        Directorix,
    }
}
