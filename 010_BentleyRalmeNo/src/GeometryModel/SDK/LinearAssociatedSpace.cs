/*
 * Managed wrapper for a native linear associated space: the constructor passes the native pointer
 * up to the GeometricSpace base, and GetNativeP casts the stored m_native back to this specific
 * native type.
 */
using Bentley.Cif;
using Bentley.Cif.SDK;


namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Defines an entity that represents a linear associated space.
    /// </summary>
    public abstract class LinearAssociatedSpace : GeometricSpace
    {
        #region Internal/Protected CTORs
        protected internal unsafe LinearAssociatedSpace(Cif.GeometryModel.SDK.LinearAssociatedSpace* native)
            :
            base((Cif.GeometryModel.SDK.GeometricSpace*)native)
        {
        }
        #endregion
        internal unsafe Cif.GeometryModel.SDK.LinearAssociatedSpace* GetNativeP()
        {
            return (Cif.GeometryModel.SDK.LinearAssociatedSpace*)m_native;
        }
    }
}
