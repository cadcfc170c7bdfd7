namespace Bentley.RalmeNo.LinearGeometry
    {
    /// <summary>
    /// This is a utility class that helps with identifying primitives in Bentley.RalmeNo.LinearGeometry. 
    /// </summary>
    public sealed partial class CurveVectorHelper
        {
        /// <summary>
        /// Default constructor
        /// </summary>
        public CurveVectorHelper()
            {
            }
        }
    }
