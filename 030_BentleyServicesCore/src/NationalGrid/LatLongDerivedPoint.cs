/*
 * Converts a latitude and longitude in degrees into an easting and northing for the chosen
 * ellipsoid. The constructor builds the Ellipsoid, then CalculateBaseCoordinates writes
 * _baseEasting and _baseNorthing from a series expansion around the ellipsoid's true origin. Only
 * after that can ShiftNorthing and ShiftEasting add offsets interpolated from the static XyShift
 * table over 350000-unit tiles. Both shift methods read only the unshifted base values, so their
 * relative order does not change the result. The shifted pair is stored as Easting and Northing
 * and copied into X and Y.
 */
using System;
using Bentley.Services.Core.Geometry;

namespace Bentley.Services.Core.NationalGrid
{
    public class LatLongDerivedPoint : Point2D
    {
        /// <summary>
        /// Indexed as [easting tile][northing tile][component], with 3 easting by 5 northing corner
        /// entries; component 0 is added to easting and component 1 to northing.
        /// </summary>
        private static readonly double[][][] XyShift;
        private readonly Ellipsoid _ellipsoid;
        private double _baseEasting;
        /// <summary>
        /// Unshifted projected coordinates; CalculateBaseCoordinates must fill them before either
        /// shift method runs.
        /// </summary>
        private double _baseNorthing;

        /// <summary>
        /// Fills the table once for the type, before any instance is built.
        /// </summary>
        static LatLongDerivedPoint()
        {
            #region helmut 250 xy

            XyShift = new double[3][][];

            XyShift[0] = new double[5][];
            XyShift[0][0] = new double[2];
            XyShift[0][0][0] = 92;
            XyShift[0][0][1] = -82;

            XyShift[0][1] = new double[2];
            XyShift[0][1][0] = 89;
            XyShift[0][1][1] = -75;

            XyShift[0][2] = new double[2];
            XyShift[0][2][0] = 85;
            XyShift[0][2][1] = -58;

            XyShift[0][3] = new double[2];
            XyShift[0][3][0] = 93;
            XyShift[0][3][1] = -47;

            XyShift[0][4] = new double[2];
            XyShift[0][4][0] = 99;
            XyShift[0][4][1] = -44;

            XyShift[1] = new double[5][];
            XyShift[1][0] = new double[2];
            XyShift[1][0][0] = 96;
            XyShift[1][0][1] = -80;

            XyShift[1][1] = new double[2];
            XyShift[1][1][0] = 96;
            XyShift[1][1][1] = -75;

            XyShift[1][2] = new double[2];
            XyShift[1][2][0] = 97;
            XyShift[1][2][1] = -62;

            XyShift[1][3] = new double[2];
            XyShift[1][3][0] = 99;
            XyShift[1][3][1] = -52;

            XyShift[1][4] = new double[2];
            XyShift[1][4][0] = 104;
            XyShift[1][4][1] = -49;

            XyShift[2] = new double[5][];
            XyShift[2][0] = new double[2];
            XyShift[2][0][0] = 102;
            XyShift[2][0][1] = -82;

            XyShift[2][1] = new double[2];
            XyShift[2][1][0] = 105;
            XyShift[2][1][1] = -78;

            XyShift[2][2] = new double[2];
            XyShift[2][2][0] = 108;
            XyShift[2][2][1] = -62;

            XyShift[2][3] = new double[2];
            XyShift[2][3][0] = 106;
            XyShift[2][3][1] = -54;

            XyShift[2][4] = new double[2];
            XyShift[2][4][0] = 107;
            XyShift[2][4][1] = -52;

            #endregion
        }

        /// <summary>
        /// Latitude and longitude are in degrees, since CalculateBaseCoordinates passes them
        /// through DegToRad; an EllipsoidType outside the two cases in Ellipsoid throws
        /// ArgumentOutOfRangeException here.
        /// </summary>
        public LatLongDerivedPoint(EllipsoidType ellipsoidType, double latitude, double longitude)
        {
            EllipsoidType = ellipsoidType;
            Latitude = latitude;
            Longitude = longitude;

            _ellipsoid = new Ellipsoid(ellipsoidType);

            CalculateBaseCoordinates(latitude, longitude);
            Northing = ShiftNorthing();
            Easting = ShiftEasting();

            // X is the easting and Y the northing, so the Point2D base holds the shifted grid
            // position.
            X = Easting;
            Y = Northing;
        }

        public EllipsoidType EllipsoidType { get; private set; }
        public double Latitude { get; private set; }
        public double Longitude { get; private set; }
        public double Northing { get; private set; }
        public double Easting { get; private set; }

        private void CalculateBaseCoordinates(double cLat, double cLong)
        {
            // Both axes are scaled by MeridianScale first, so every radius derived below already
            // includes that factor.
            var a = _ellipsoid.MajorSemiAxis*_ellipsoid.MeridianScale;
            var b = _ellipsoid.MinorSemiAxis*_ellipsoid.MeridianScale;

            var c = DegToRad(cLat);
            var e = DegToRad(_ellipsoid.TrueOriginLattitude);

            // r is the squared eccentricity (a² − b²)/a²; as a ratio, it is unchanged by the
            // common scale factor.
            var r = (Math.Pow(a, 2) - Math.Pow(b, 2))/Math.Pow(a, 2);

            // t and u are the two radii of curvature at latitude c, and v = t/u − 1 feeds the
            // higher-order terms.
            var t = a/Math.Sqrt(1 - r*Math.Pow(Math.Sin(c), 2));
            var u = t*(1 - r)/(1 - r*Math.Pow(Math.Sin(c), 2));
            var v = t/u - 1;

            //m formula

            var x = (a - b)/(a + b);
            var y = Math.Pow(x, 2);
            var z = Math.Pow(x, 3);

            var m1 = 1 + x + y*5/4 + z*5/4;
            var m2 = 3*x + 3*y + z*21/8;
            var m3 = y*15/8 + z*15/8;
            var m4 = z*35/24;

            // Each coefficient after m1 is multiplied by sin(k(c − e))·cos(k(c + e)) for k = 1, 2,
            // 3, while m1 takes the plain latitude difference; at c = e all four terms vanish, so
            // the meridian part is 0.
            m1 *= c - e;
            m2 = m2*Math.Sin((c - e)*1)*Math.Cos((c + e)*1);
            m3 = m3*Math.Sin((c - e)*2)*Math.Cos((c + e)*2);
            m4 = m4*Math.Sin((c - e)*3)*Math.Cos((c + e)*3);

            var midStepNorthing = m1 - m2 + m3 - m4;
            midStepNorthing *= b;
            // Scaling by b turns the angular series into a distance along the meridian before the
            // origin offset is added.
            var midStepNorthing1 = _ellipsoid.OriginGridNorthing + midStepNorthing;

            var midStepEasting = Math.Sin(c)*Math.Cos(c)*t/2;

            var midStepEasting1 = t/24*Math.Sin(c)*Math.Pow(Math.Cos(c), 3)*(5 - Math.Pow(Math.Tan(c), 2) + 9*v);
            var midStepEasting2 = t/720*Math.Sin(c)*Math.Pow(Math.Cos(c), 5)*(61 - 58*Math.Pow(Math.Tan(c), 2) +
                                                                              Math.Pow(Math.Tan(c), 4));

            // Longitude difference from the true origin, in radians; for an origin of -2 degrees
            // and a longitude of -1, lambda is 1/57.2958 ≈ 0.017453.
            var lambda = DegToRad(cLong) - DegToRad(_ellipsoid.TrueOriginLongditude);

            // Northing takes only even powers of lambda, so points equally far east and west of
            // the origin longitude share a base northing.
            _baseNorthing = midStepNorthing1 + midStepEasting*Math.Pow(lambda, 2) + midStepEasting1*Math.Pow(lambda, 4) +
                            midStepEasting2*Math.Pow(lambda, 6);

            //easting

            var initStep = t*Math.Cos(c);
            var initStep1 = t/6*Math.Pow(Math.Cos(c), 3)*(t/u - Math.Pow(Math.Tan(c), 2));
            var initStep2 = t/120*Math.Pow(Math.Cos(c), 5)*(5 - 18*Math.Pow(Math.Tan(c), 2) + Math.Pow(Math.Tan(c), 4) +
                                                            14*v - 58*Math.Pow(Math.Tan(c), 2) * v);

            // Easting takes only odd powers of lambda: with lambda 0 the base easting is exactly
            // OriginGridEasting, which is 400000 for both ellipsoids.
            _baseEasting = _ellipsoid.OriginGridEasting + lambda*initStep + Math.Pow(lambda, 3)*initStep1 +
                           Math.Pow(lambda, 5)*initStep2;
        }

        private double ShiftNorthing()
        {
            // Tile indices must be 0 or 1 for easting and 0 to 3 for northing so that the +1
            // corners stay inside the 3-by-5 table, which means a base easting in [0, 700000) and
            // a base northing in [0, 1400000); outside that range the array access throws
            // IndexOutOfRangeException.
            var tileEasting = (int) Math.Floor(_baseEasting/350000);
            var tileNorthing = (int) Math.Floor(_baseNorthing/350000);

            var easting = _baseEasting - tileEasting*350000;
            var northing = _baseNorthing - tileNorthing*350000;

            // ut and uv give the position inside the tile, from 0 to 1; for a base easting of
            // 400000 and northing of 500000 the tile is [1][1], ut ≈ 0.1429 and uv ≈ 0.4286,
            // giving corner weights of about 0.490, 0.082, 0.061 and 0.367, which sum to 1.
            var ut = easting/350000;
            var uv = northing/350000;


            // Corners run counter-clockwise from the lower-left, (e, n), (e+1, n), (e+1, n+1), (e,
            // n+1), matching the order of the weights in the formula below.
            var offset1 = XyShift[tileEasting][tileNorthing][1];
            var offset2 = XyShift[tileEasting + 1][tileNorthing][1];
            var offset3 = XyShift[tileEasting + 1][tileNorthing + 1][1];
            var offset4 = XyShift[tileEasting][tileNorthing + 1][1];

            //    % Bilinear interpolation for UOffset.
            var uOffset = (1 - ut)*(1 - uv)*offset1 + ut*(1 - uv)*offset2 + ut*uv*offset3 + (1 - ut)*uv*offset4;

            return _baseNorthing + uOffset;
        }

        /// <summary>
        /// Uses the same tiling and weights as ShiftNorthing, but reads component 0 and adds the
        /// result to the base easting.
        /// </summary>
        private double ShiftEasting()
        {
            var tileEasting = (int) Math.Floor(_baseEasting/350000);
            var tileNorthing = (int) Math.Floor(_baseNorthing/350000);

            var easting = _baseEasting - tileEasting*350000;
            var northing = _baseNorthing - tileNorthing*350000;

            var ut = easting/350000;
            var uv = northing/350000;


            var offset1 = XyShift[tileEasting][tileNorthing][0];
            var offset2 = XyShift[tileEasting + 1][tileNorthing][0];
            var offset3 = XyShift[tileEasting + 1][tileNorthing + 1][0];
            var offset4 = XyShift[tileEasting][tileNorthing + 1][0];

            //    % Bilinear interpolation for UOffset.
            var uOffset = (1 - ut)*(1 - uv)*offset1 + ut*(1 - uv)*offset2 + ut*uv*offset3 + (1 - ut)*uv*offset4;

            return _baseEasting + uOffset;
        }

        private static double DegToRad(double degrees)
        {
            // 57.29577951308232 is 180/π, the number of degrees in a radian.
            return degrees/57.29577951308232;
        }

        public override string ToString()
        {
            // Prints Easting before Northing, and names the ellipsoid by its enum name through
            // Enum.GetName.
            return string.Format("LL84({0}, {1}) => {2}({3}, {4})", Latitude, Longitude,
                Enum.GetName(typeof (EllipsoidType), EllipsoidType), Easting, Northing);
        }
    }
}
