using Bentley.Cif;
using Bentley.Cif.SDK;
using Bentley.RalmeNo.SDK;


namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Adaptor for the object collection of SpeedSections
    /// </summary>
    internal class SpeedSectionAdaptor : SpeedSectionCollectionCursor
    {
        /// <summary>
        /// Only passes the pointer to the base cursor, which owns release on Dispose.
        /// </summary>
        public unsafe SpeedSectionAdaptor(Cif.SDK.SpeedSectionCollection* col)
            : base(col)
        {
        }
    }
}
