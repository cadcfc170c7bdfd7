#region

using System.Runtime.CompilerServices;

#endregion

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Read-only support accessor methods for concrete type Bentley.RalmeNo.GeometryModel.SDK.XSectionNamedBoundary.
    /// </summary>
    internal class XSectionNamedBoundaryRO : global::Bentley.RalmeNo.GeometryModel.SDK.XSectionNamedBoundary
    {
        #region Constructors and Destructors
        
        /// <summary>
        /// Hands the native named boundary pointer unchanged to the base wrapper. This subclass
        /// stores nothing itself, so all reads go through the base type's accessors.
        /// </summary>
        protected internal unsafe XSectionNamedBoundaryRO(global::Bentley.Cif.GeometryModel.SDK.XSectionNamedBoundary* native) : base(native)
        {
        }

        #endregion
    } // end of XSectionNamedBoundaryRO
} // end of Bentley.RalmeNo.GeometryModel.SDK namespace
