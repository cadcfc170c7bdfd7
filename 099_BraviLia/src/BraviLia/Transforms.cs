/*
 * Converts between units of resolution and master units and between DgnPlatformNET and interop
 * transform types, and builds a transform that cancels a view's rotation about the Z axis. Each
 * method reads the active model or application through SignsApp at the time it is called.
 */
using Bentley.DgnPlatformNET;
using Bentley.Interop.MicroStationDGN;

namespace BraviLia
{
    public static class Transforms
    {
        public static double UorPerMaster()
        {
            // Units of resolution per master unit of the active model, used by Convert as the
            // divisor.
            return ((DgnModelRef)SignsApp.GetActiveDgnModel()).GetModelInfo().UorPerMaster;
        }

        public static Transform3d Convert(TransformInfo transform)
        {
            Transform3d transform3d = default(Transform3d);
            double uorPerMaster = Transforms.UorPerMaster();
            Bentley.GeometryNET.DTransform3d dTransform3d = transform.GetTransform();
            // Only the translation is scaled to master units: with 10000 units per master unit, a
            // translation X of 25000 becomes 2.5. The rotation rows are copied unchanged because
            // they carry no units.
            transform3d.TranslationX = dTransform3d.Translation.X / uorPerMaster;
            transform3d.TranslationY = dTransform3d.Translation.Y / uorPerMaster;
            transform3d.TranslationZ = dTransform3d.Translation.Z / uorPerMaster;
            transform3d.RowX.X = dTransform3d.RowX.X;
            transform3d.RowX.Y = dTransform3d.RowX.Y;
            transform3d.RowX.Z = dTransform3d.RowX.Z;
            transform3d.RowY.X = dTransform3d.RowY.X;
            transform3d.RowY.Y = dTransform3d.RowY.Y;
            transform3d.RowY.Z = dTransform3d.RowY.Z;
            transform3d.RowZ.X = dTransform3d.RowZ.X;
            transform3d.RowZ.Y = dTransform3d.RowZ.Y;
            transform3d.RowZ.Z = dTransform3d.RowZ.Z;
            return transform3d;
        }

        public static Transform3d ViewRotation(View View)
        {
            double angle = 0;
            Matrix3d rotation = View.Rotation;
            if (!SignsApp.microstation.Matrix3dIsXYRotation(ref rotation, ref angle))
            {
                // A view that is not a pure rotation in the XY plane gets the identity, so no
                // correction is applied.
                return SignsApp.microstation.Transform3dIdentity();
            }
            // Rotating by the negated angle about Z through the origin undoes the view's rotation;
            // a view turned 30 degrees gives a transform that turns by minus 30 degrees.
            Matrix3d matrix3d = SignsApp.microstation.Matrix3dFromVectorAndRotationAngle(SignsApp.microstation.Point3dFromXYZ(0, 0, 1), 0 - angle);
            return SignsApp.microstation.Transform3dFromMatrix3dAndFixedPoint3d(ref matrix3d, SignsApp.microstation.Point3dZero());
        }
    }
}
