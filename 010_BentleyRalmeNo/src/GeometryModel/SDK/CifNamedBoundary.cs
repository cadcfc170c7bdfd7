namespace Bentley.RalmeNo.GeometryModel.SDK
    {
    /// <summary>This is the in-memory entity of a named boundary that wraps a native named boundary.</summary>
    public abstract class CifNamedBoundary: ModelEntity
        {
        /// <summary>
        /// The native boundary is stored as a ConsensusItem. GetNativeP casts it back.
        /// </summary>
        internal unsafe CifNamedBoundary (Bentley.Cif.GeometryModel.SDK.CifNamedBoundary* native) : base ((Bentley.Cif.SDK.ConsensusItem*)native) {}
        internal unsafe new Bentley.Cif.GeometryModel.SDK.CifNamedBoundary* GetNativeP()
            {
            // This cast is valid only because the constructor received a native CifNamedBoundary.
            return (Bentley.Cif.GeometryModel.SDK.CifNamedBoundary*)m_native;
            }
        }
    }
