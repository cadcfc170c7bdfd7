#region

using System.Runtime.CompilerServices;

#endregion

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Mutator support accessor methods for abstract type Bentley.RalmeNo.GeometryModel.SDK.ThreeDCutView.
    /// </summary>
    public abstract class ThreeDCutView : global::Bentley.RalmeNo.GeometryModel.SDK.ModelEntity
    {
        #region Constructors and Destructors
        
        /// <summary>
        /// The native pointer is stored through the base as a consensus item. GetNativeP casts it
        /// back, so it must really point to a 3D cut view.
        /// </summary>
        internal unsafe ThreeDCutView(global::Bentley.Cif.GeometryModel.SDK.ThreeDCutView* native) : base((Bentley.Cif.SDK.ConsensusItem*) native)
        {
        }

        /// <summary>
        /// Returns the <see cref="global::Bentley.Cif.GeometryModel.SDK.ThreeDCutView"/> native pointer.
        /// </summary>
        internal unsafe Bentley.Cif.GeometryModel.SDK.ThreeDCutView* GetNativeP()
        {
            // The cast is unchecked. It is only valid because the constructor accepts nothing but
            // a native 3D cut view pointer.
            return (Bentley.Cif.GeometryModel.SDK.ThreeDCutView*) m_native;
        }

        #endregion
    } // end of ThreeDCutViewMutator
} // end of Bentley.RalmeNo.GeometryModel.SDK namespace
