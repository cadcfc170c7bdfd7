using System.Collections;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;

namespace Bentley.RalmeNo.GeometryModel
    {
    /// <summary>
    /// The class of signed distance parameter without unit.
    /// </summary>
    public class SignedDistanceParameter : Model.Parameter
        {
        /// <summary>
        /// Signed, so the value may be negative; no range is enforced.
        /// </summary>
        private double m_distance;
        /// <summary>
        /// Starts as an empty list so callers can add links without a null check; the setter may
        /// replace it with any list, including null.
        /// </summary>
        private IList m_pointRulesLink = new ArrayList();

        /// <summary>
        /// Initializes a new instance of <code>Bentley.RalmeNo.GeometryModel.SignedDistanceParameter</code> class.
        /// </summary>
        protected SignedDistanceParameter() : base() 
            { }

        /// <summary>
        /// Creates a new instance of <code>Bentley.RalmeNo.GeometryModel.SignedDistanceParameter</code> class.
        /// </summary>
        /// <returns>A new <code>SignedDistanceParameter</code>.</returns>
        internal static SignedDistanceParameter Create()
            {
            return new SignedDistanceParameter();
            }

        /// <summary>
        /// Initializes a new instance of <code>Bentley.RalmeNo.GeometryModel.SignedDistanceParameter</code> class.
        /// </summary>
        /// <param name="distance">The distance value.</param>
        public SignedDistanceParameter(double distance) : base()
            {
            // Keeps the sign of the distance; negative values are stored unchanged.
            m_distance = distance;
            }

        /// <summary>
        /// Gets or sets the distance value.
        /// </summary>
        public double Distance
            { get { return m_distance; } set { m_distance = value; } }

        /// <summary>
        /// Gets or sets the point rules linked to the parameter.
        /// </summary>
        internal IList PointRulesLink
            { get { return m_pointRulesLink; } set { m_pointRulesLink = value; } }
        }
    }
