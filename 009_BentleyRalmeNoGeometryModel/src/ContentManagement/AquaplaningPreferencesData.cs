/*
 * Holds the aquaplaning risk thresholds and a maximum flow-line length as plain settable values
 * with defaults.
 */
namespace Bentley.RalmeNo.GeometryModel.ContentManagement
    {
    #region  AquaplaningPreferencesData

    public class AquaplaningPreferencesData
        {
        /// <summary>
        /// The defaults rise in steps of 0.001 from low to acceptable to high risk. The setters
        /// store any value without checking that this order still holds.
        /// </summary>
        private double m_lowRiskUpperLimit = 0.002;
        private double m_acceptableRiskUpperLimit = 0.003;
        private double m_highRiskUpperLimit = 0.004;
        private double m_maximumFlowLineLength = 10.0;

        public double LowRiskUpperLimit
            {
            get { return m_lowRiskUpperLimit; }
            set { m_lowRiskUpperLimit = value; }
            }

        public double AcceptableRiskUpperLimit
            {
            get { return m_acceptableRiskUpperLimit; }
            set { m_acceptableRiskUpperLimit = value; }
            }

        public double HighRiskUpperLimit
            {
            get { return m_highRiskUpperLimit; }
            set { m_highRiskUpperLimit = value; }
            }

        /// <summary>
        /// Stored as given; there is no range check on set.
        /// </summary>
        public double MaximumFlowLineLength
            {
            get { return m_maximumFlowLineLength; }
            set { m_maximumFlowLineLength = value; }
            }
        }

    #endregion
    }
