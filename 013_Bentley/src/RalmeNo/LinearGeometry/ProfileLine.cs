using Bentley.GeometryNET;
using Bentley.Cif.LinearGeometry;

namespace Bentley.RalmeNo.LinearGeometry
    {
    /// <summary>
    /// Profile Line type.
    /// </summary>
    public unsafe partial class ProfileLine : ProfilePrimitiveElement
    {
        internal IBcVLinearLine* GetUnmanaged()
        {
            return (IBcVLinearLine*)this.getBcLinearEl();
        }
        internal ProfileLine(IBcVLinearLine* bcProfileLine) : base((IBcVLinearEl*)bcProfileLine)
            {
            }

        /// <summary>
        /// Gets slope in the form of GetSlopeAtX at the z.Plan "end" point.
        /// </summary>
        /// <returns></returns>
        public double Slope
        {
            get
                {
                DPoint3d pt = EndPoint.Coordinates;
                // The slope is taken at the end X; for a line it is the same everywhere.
                return GetSlopeAtX (pt.X);
                }
        }

        /// <summary>
        /// Visitor Pattern Accept
        /// </summary>
        /// <param name="visitor"><see cref="LinearElementVisitor"/></param>
        public override void Accept (LinearElementVisitor visitor)
            {
                visitor.Visit (this);
            }

        /// <summary>
        ///  Retrieve all line vertices in this profile element
        /// </summary>
        /// <returns>list of points or null</returns>
        public override DPoint3d[] LineStringVertices
            {
            get
                {
                // Always exactly two points are returned, start then end, never null.
                DPoint3d[] pts = new DPoint3d[2];
                DPoint3d start = StartPoint.Coordinates;
                pts[0] =  start;
                DPoint3d end = EndPoint.Coordinates;
                pts[1] = end;
            
                return pts;
                }
            }
        }
    }
