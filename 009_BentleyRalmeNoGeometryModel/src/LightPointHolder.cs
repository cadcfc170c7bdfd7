using Bentley.GeometryNET;

using Bentley.RalmeNo.Geometry;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Internal implementation used in argument list of the create/update transaction 
    /// </summary>
    internal class LightPointHolder : PointProxy
    {
        #region Constructors
        /// <summary>
        /// Default constructor - set the internal values to CIF Undefined
        /// </summary>
        public LightPointHolder()
        {
            // An empty holder starts at the undefined point rather than the origin; its rotation
            // stays 0.
            m_coordinates = Helper.UndefinedPoint;
        }

        /// <summary>
        /// Constructor for LightPointHolder
        /// </summary>
        /// <param name="coordinates">Temporary coordinates</param>
        /// <param name="rotation">Temporary rotation</param>
        public LightPointHolder(DPoint3d coordinates, double rotation)
        {
            // Stored as is, with no validation; the undefined point is allowed here too.
            m_coordinates = coordinates;
            m_rotation = rotation;
        }
        #endregion Constructors

        public override DPoint3d GetCoordinates()
        {
            return m_coordinates;
        }

        public override void SetCoordinates(DPoint3d coordinates)
        {
            m_coordinates = coordinates;
        }

        DPoint3d m_coordinates;
        double m_rotation;
        public override double Rotation
        {
            get
            {
                return m_rotation;
            }
            set
            {
                m_rotation = value;
            }
        }
    }
}
