/*
 * Three configured offset coordinates; ToPoint3d copies them into a new MicroStation point.
 */
using Bentley.Interop.MicroStationDGN;

namespace KeyMapPdf
{
    class MapOffset
    {
        public double X;
        public double Y;
        public double Z;

        public Point3d ToPoint3d()
        {
            return new Point3d
            {
                X = this.X,
                Y = this.Y,
                Z = this.Z
            };
        }
    }
}
