using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;

namespace Bentley.RalmeNo.GeometryModel
    {
    /// <summary>
    /// The class of double parameter without unit.
    /// </summary>
    public class DoubleParameter : Model.Parameter
        {
        /// <summary>
        /// Plain value with no unit, so nothing converts it on read or write.
        /// </summary>
        private double m_double;

        /// <summary>
        /// Initializes a new instance of <code>Bentley.RalmeNo.GeometryModel.DoubleParameter</code> class.
        /// </summary>
        protected DoubleParameter() : base() 
            { }

        /// <summary>
        /// Creates a new instance of <code>Bentley.RalmeNo.GeometryModel.DoubleParameter</code> class.
        /// </summary>
        /// <returns>A new <code>DoubleParameter</code>.</returns>
        internal static DoubleParameter Create()
            {
            return new DoubleParameter();
            }

        /// <summary>
        /// Initializes a new instance of <code>Bentley.RalmeNo.GeometryModel.DoubleParameter</code> class.
        /// </summary>
        /// <param name="doubleValue">The double value.</param>
        public DoubleParameter(double doubleValue) : base()
            {
            // Stores the value exactly as given; no range is enforced.
            m_double = doubleValue;
            }

        /// <summary>
        /// Gets or sets the double value.
        /// </summary>
        public double Double
            { get { return m_double; } set { m_double = value; } }
        }
    }
