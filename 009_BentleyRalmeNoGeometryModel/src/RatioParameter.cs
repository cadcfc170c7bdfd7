using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel
    {
    /// <summary>
    /// The class ratio of parameter.
    /// </summary>
    public class RatioParameter : Model.Parameter, IRatioProvider
        {
        /// <summary>
        /// Held as given; no check is made that the ratio is valid.
        /// </summary>
        private Bentley.RalmeNo.Objects.Ratio m_ratio;

        /// <summary>
        /// Initializes a new instance of <code>Bentley.RalmeNo.GeometryModel.RatioParameter</code> class.
        /// </summary>
        protected RatioParameter()
            : base()
            { }

        /// <summary>
        /// Creates a new instance of <code>Bentley.RalmeNo.GeometryModel.RatioParameter</code> class.
        /// </summary>
        /// <returns>A new <code>RatioParameter</code>.</returns>
        internal static RatioParameter Create()
            {
            // Leaves the ratio at its default until it is set.
            return new RatioParameter();
            }

        /// <summary>
        /// Initializes a new instance of <code>Bentley.RalmeNo.GeometryModel.RatioParameter</code> class.
        /// </summary>
        /// <param name="ratio">The ratio of parameter.</param>
        public RatioParameter(Bentley.RalmeNo.Objects.Ratio ratio)
            : base()
            { m_ratio = ratio; }

        /// <summary>
        /// Gets or sets the ratio value.
        /// </summary>
        public Bentley.RalmeNo.Objects.Ratio Ratio
            { get { return m_ratio; } set { m_ratio = value; } }
        }
    }
