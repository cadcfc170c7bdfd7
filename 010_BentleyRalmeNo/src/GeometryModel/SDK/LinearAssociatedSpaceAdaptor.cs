using Bentley.Cif;
using Bentley.Cif.SDK;
using Bentley.RalmeNo.SDK;


namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Adaptor for the object collection of LinearAssociatedSpaces
    /// </summary>
    internal class LinearAssociatedSpaceAdaptor : LinearAssociatedSpaceCollectionCursor
    {
        /// <summary>
        /// Only passes the pointer to the base cursor.
        /// </summary>
        public unsafe LinearAssociatedSpaceAdaptor(Cif.SDK.LinearAssociatedSpaceCollection* col)
            : base(col)
        {
        }
    }
}
