/*
 * Nine volume choices numbered 0 to 8 without gaps; None is the zero default.
 */
namespace Bentley.RalmeNo.GeometryModel.ContentManagement
{
    public enum MeshVolumeOption
    {
        None = 0,
        Existing = 1,
        Design = 2,
        Substrata = 3,
        Subgrade = 4,
        Cut = 5,
        Fill = 6,
        Unsuitable = 7,
        Custom = 8,
    }
}
