namespace Bentley.InRoads.Sdk.Common
{
    /// <summary>
    /// Use a point structure to pass X and Y values in the SDK.
    /// The values in the structure are stored in double precision using a double.
    /// </summary>
    public struct Point2d
    {
        public double X;
        public double Y;

        /// <summary>
        /// Use a point value with X and Y in double precision.
        /// </summary>
        public Point2d(double x,double y)
        {
            // Both fields must be set before the constructor ends, as required for a struct
            // constructor.
            this.X=x;
            this.Y=y;
        }

        /// <summary>
        /// Drops nothing but Z's absence; each read returns a new DPoint2d holding X and Y.
        /// </summary>
        internal DPoint2d CStructPoint
        {
            get
            {
                DPoint2d m_Point=new DPoint2d();
                m_Point.x=X;
                m_Point.y=Y;
                return m_Point;
            }
        }
    }
}
