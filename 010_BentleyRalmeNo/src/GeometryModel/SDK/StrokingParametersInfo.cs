using Bentley.GeometryNET;
namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Paramaters for vertical stroking.
    /// </summary>
    public class StrokingParametersInfo
    {
        /// <summary>
        /// Create initial stroking info to be used with other constructors.
        /// </summary>
        public StrokingParametersInfo()
        {
        } 
    }
}
