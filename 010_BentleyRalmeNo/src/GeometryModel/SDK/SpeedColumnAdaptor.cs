using Bentley.Cif;
using Bentley.Cif.SDK;
using Bentley.RalmeNo.SDK;


namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Adaptor for the object collection of SpeedColumns
    /// </summary>
    internal class SpeedColumnAdaptor : SpeedColumnCollectionCursor
    {
        /// <summary>
        /// Only passes the pointer to the base cursor.
        /// </summary>
        public unsafe SpeedColumnAdaptor(Cif.SDK.SpeedColumnCollection* col)
            : base(col)
        {
        }
    }
}
