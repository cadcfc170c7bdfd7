using Bentley.Cif;
using Bentley.Cif.SDK;
using Bentley.RalmeNo.SDK;


namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Adaptor for the object collection of SpeedLimits
    /// </summary>
    internal class SpeedLimitAdaptor : SpeedLimitCollectionCursor
    {
        /// <summary>
        /// Only passes the pointer to the base cursor.
        /// </summary>
        public unsafe SpeedLimitAdaptor(Cif.SDK.SpeedLimitCollection* col)
            : base(col)
        {
        }
    }
}
