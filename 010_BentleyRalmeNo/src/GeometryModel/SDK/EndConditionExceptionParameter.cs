using Bentley.RalmeNo.Modeling;

namespace Bentley.RalmeNo.GeometryModel.SDK
    {
    /// <doc_internal/>
    public class EndConditionExceptionParameter
        {
        /// <summary>
        /// The full constructor for the CMT AddExceptionEndCondition method.
        /// </summary>
        public EndConditionExceptionParameter(double startDistance, double endDistance, string strDescription, EndConditionExceptionMode endConditionMode)
            {
            // Stored without validation; the description may be null.
            mStartDistance = startDistance;
            mEndDistance = endDistance;
            mDescription = strDescription;
            mMode = endConditionMode;
            }

        /// <summary>
        /// Mode of exception.
        /// </summary>
        public EndConditionExceptionMode Mode
            {
            get { return mMode; }
            }

        /// <summary>
        /// A general Description of the exception.
        /// </summary>
        public string Description
            {
            get { return mDescription; }
            }

        /// <summary>
        /// The start position.
        /// </summary>
        public double StartDistance
            {
            get { return mStartDistance; }
            }

        /// <summary>
        /// The end position.
        /// </summary>
        public double EndDistance
            {
            get { return mEndDistance; }
            }

        /// <summary>
        /// Every field is set only in the constructor, so an instance cannot change after it is
        /// built.
        /// </summary>
        private double mStartDistance;
        private double mEndDistance;
        private string mDescription;
        private EndConditionExceptionMode mMode;
        }
    }
