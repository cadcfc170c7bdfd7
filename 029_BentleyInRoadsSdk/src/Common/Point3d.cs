using System;

namespace Bentley.InRoads.Sdk.Common
{
    /// <summary>
    /// Use a 3D point structure to pass X,Y and Z values in the SDK.
    /// The values in the structure are stored in double precision using a double.
    /// </summary>
    public struct Point3d
    {
        public double X;
        public double Y;
        public double Z;

        /// <summary>
        /// Use a point value with X, Y and Z in double precision.
        /// </summary>
        public Point3d(double x, double y, double z)
        {
            this.X=x;
            this.Y=y;
            this.Z=z;
        }
        /// <summary>
        /// Override for ToString method
        /// </summary>
        public override string ToString()
        {
            // The literal comma separator means a value such as (1.5,2,3) uses the current culture
            // for the numbers themselves, so a comma-decimal culture yields ambiguous text.
            string m_Separator=",";
            return "(" + X + m_Separator + Y + m_Separator + Z + ")";
        }

        internal DPoint3d CStructPoint
        {
            get
            {
                // Builds a fresh unmanaged-layout copy on each read, so later changes to this
                // point never reach a copy already handed out.
                DPoint3d m_Point=new DPoint3d();
                m_Point.x=X;
                m_Point.y=Y;
                m_Point.z=Z;
                return m_Point;
            }
        }

        /// <summary>
        /// Test equality within a tolerance of 0.00001
        /// </summary>
        bool AreEqual(double x,double y)
        {
            // Two values count as equal only when they differ by less than 0.00001; for example,
            // 1.000004 and 1.000012 differ by 0.000008 and match.
            return Math.Abs(x - y) < 0.00001;
        }
    }
}
