// Stand-in for the host's COM arc element object: a view of a stand-in arc (centre in Points[0]; Radius1/Radius2 in
// UORs, Rotation, Start, Sweep in degrees) in master units.
using System;
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed class ArcElementObject : ElementObject, ArcElement
    {
        internal ArcElementObject(ElementData data) : base(data) { }

        private double Uor
        {
            get { return Data.Model == null ? HostRuntime.ActiveModel.UorPerMaster : Data.Model.UorPerMaster; }
        }

        public Point3d CenterPoint
        {
            get { return new Point3d { X = Data.Points[0].X / Uor, Y = Data.Points[0].Y / Uor, Z = Data.Points[0].Z / Uor }; }
        }

        public double PrimaryRadius
        {
            get { return Data.Number("Radius1") / Uor; }
        }

        public double StartAngle
        {
            get { return (Data.Number("Start") + Data.Number("Rotation")) * Math.PI / 180; }
        }

        public double SweepAngle
        {
            get { return Data.Number("Sweep") * Math.PI / 180; }
        }

        public Point3d StartPoint
        {
            get { return At(StartAngle); }
        }

        public Point3d EndPoint
        {
            get { return At(StartAngle + SweepAngle); }
        }

        /// <summary>
        /// Uses only the primary radius, so for an elliptical arc this differs from the host, which
        /// gives the true length along the curve.
        /// </summary>
        public double Length
        {
            get { return Math.Abs(SweepAngle) * PrimaryRadius; }
        }

        private Point3d At(double angle)
        {
            Point3d c = CenterPoint;
            return new Point3d { X = c.X + PrimaryRadius * Math.Cos(angle), Y = c.Y + PrimaryRadius * Math.Sin(angle), Z = c.Z };
        }
    }
}
