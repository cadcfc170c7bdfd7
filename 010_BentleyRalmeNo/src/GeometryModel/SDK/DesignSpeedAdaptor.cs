using Bentley.Cif;
using Bentley.Cif.SDK;
using Bentley.RalmeNo.SDK;


namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Adaptor for the object collection of Design Speeds
    /// </summary>
    internal class DesignSpeedAdaptor : DesignSpeedCollectionCursor
    {
        /// <summary>
        /// Only passes the pointer to the base cursor, which then holds it and releases it on
        /// Dispose.
        /// </summary>
        public unsafe DesignSpeedAdaptor(Cif.SDK.DesignSpeedCollection* col)
            : base(col)
        {
        }
    }
}
