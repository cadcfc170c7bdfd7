// Stand-in for the host geometry library's identity transform and moves by a point or vector
// (Bentley.GeometryNET.DTransform3d.Identity, FromTranslation(DPoint3d/DVector3d)), given as static extension members.
namespace Bentley.GeometryNET
{
    public static class DTransform3dMembers
    {
        extension(DTransform3d)
        {
            public static DTransform3d Identity => DTransform3d.FromTranslation(0, 0, 0);

            public static DTransform3d FromTranslation(DPoint3d translation)
            {
                return DTransform3d.FromTranslation(translation.X, translation.Y, translation.Z);
            }

            public static DTransform3d FromTranslation(DVector3d translation)
            {
                return DTransform3d.FromTranslation(translation.X, translation.Y, translation.Z);
            }
        }
    }
}
