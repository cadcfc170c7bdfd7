// Stand-in for the host's COM application object (Bentley.Interop.MicroStationDGN.Application), continued: rasters,
// transients, scaling transforms, command and status prompts and view redraws.
using Bentley.Host;

namespace Bentley.Interop.MicroStationDGN
{
    public partial class Application
    {
        public RasterManager RasterManager { get; } = new Bentley.Host.Com.RasterManagerObject();

        public Point3d Point3dZero()
        {
            return new Point3d();
        }

        public Matrix3d Matrix3dFromScale(double Scale)
        {
            return new Matrix3d { RowX = new Point3d { X = Scale }, RowY = new Point3d { Y = Scale }, RowZ = new Point3d { Z = Scale } };
        }

        /// <summary>The matrix applied about the fixed point: p' = M (p - F) + F.</summary>
        public Transform3d Transform3dFromMatrix3dAndFixedPoint3d(ref Matrix3d Matrix, ref Point3d FixedPoint)
        {
            Matrix3d m = Matrix;
            Point3d f = FixedPoint;
            return new Transform3d
            {
                RowX = m.RowX, TranslationX = f.X - (m.RowX.X * f.X + m.RowX.Y * f.Y + m.RowX.Z * f.Z),
                RowY = m.RowY, TranslationY = f.Y - (m.RowY.X * f.X + m.RowY.Y * f.Y + m.RowY.Z * f.Z),
                RowZ = m.RowZ, TranslationZ = f.Z - (m.RowZ.X * f.X + m.RowZ.Y * f.Y + m.RowZ.Z * f.Z),
            };
        }

        /// <summary>Shows the element for display only (printed); Reset on the container takes it off again.</summary>
        public TransientElementContainer CreateTransientElementContainer1(_Element Elements, MsdTransientFlags Flags, MsdViewMask Views, MsdDrawingMode DrawMode)
        {
            return new Bentley.Host.Com.TransientElementContainerObject(Elements);
        }

        public void ShowCommand(string Command)
        {
            HostRuntime.Print("[Command] " + Command);
        }

        public void ShowStatus(string Status)
        {
            HostRuntime.Print("[Status] " + Status);
        }

        public void RedrawAllViews(MsdDrawingMode DrawMode = MsdDrawingMode.msdDrawingModeNormal)
        {
        }
    }
}
