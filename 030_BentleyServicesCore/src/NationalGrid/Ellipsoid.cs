/*
 * Holds the fixed constants that one ellipsoid type needs for projection: origin latitude and
 * longitude in degrees, the two semi-axes, a scale factor, and the grid easting and northing added
 * at the origin. The constructor picks them by type and throws ArgumentOutOfRangeException for any
 * other value.
 */
using System;

namespace Bentley.Services.Core.NationalGrid
{
    internal class Ellipsoid
    {
        public Ellipsoid(EllipsoidType ellipsoidType)
        {
            EllipsoidType = ellipsoidType;

            switch (ellipsoidType)
            {
                case EllipsoidType.Osgb36:
                    TrueOriginLattitude = 49;
                    TrueOriginLongditude = -2;
                    MajorSemiAxis = 6377563.396;
                    MinorSemiAxis = 6356256.910;
                    MeridianScale = 0.9996012717;

                    OriginGridNorthing = -100000.0;
                    OriginGridEasting = 400000.0;
                    break;

                // Grs80 shares every origin, scale and grid value with Osgb36; only the two
                // semi-axes differ.
                case EllipsoidType.Grs80:
                    TrueOriginLattitude = 49;
                    TrueOriginLongditude = -2;
                    MajorSemiAxis = 6378137.000;
                    MinorSemiAxis = 6356752.3141;
                    MeridianScale = 0.9996012717;

                    OriginGridNorthing = -100000.0;
                    OriginGridEasting = 400000.0;
                    break;

                default:
                    throw new ArgumentOutOfRangeException("ellipsoidType");
            }
        }

        /// <summary>
        /// Private setters mean these values are fixed once the constructor returns.
        /// </summary>
        public double OriginGridEasting { get; private set; }
        public double OriginGridNorthing { get; private set; }

        public double TrueOriginLattitude { get; private set; }
        public double TrueOriginLongditude { get; private set; }
        public double MajorSemiAxis { get; private set; }
        public double MeridianScale { get; private set; }
        public double MinorSemiAxis { get; private set; }
        public EllipsoidType EllipsoidType { get; private set; }
    }
}
