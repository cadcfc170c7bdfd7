// Stand-in for the host's native reprojection choice (Bentley.GeoCoordinates.ReprojectionOption), in the order of the
// settings' standard values (Never, Always, IfLarge).
namespace Bentley.GeoCoordinates
{
    public enum ReprojectionOption
    {
        Never = 0,
        Always = 1,
        IfLarge = 2,
    }
}
