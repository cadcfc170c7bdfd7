namespace Bentley.RalmeNo.GeometryModel.SDK
    {
    /// <summary>
    /// This is the in-memory proxy of an <see cref="Alignment"/> that wraps a native alignment proxy.
    /// </summary>
    public abstract class AlignmentProxy: Alignment
        {
        /// <summary>
        /// The native proxy is passed up as a native Alignment. The base keeps it as the wrapped
        /// pointer.
        /// </summary>
        internal unsafe AlignmentProxy (Bentley.Cif.GeometryModel.SDK.AlignmentProxy* native) : base ((Bentley.Cif.GeometryModel.SDK.Alignment*)native) { }
        internal unsafe new Bentley.Cif.GeometryModel.SDK.AlignmentProxy* GetNativeP()
            {
            // Narrows the base pointer back to the proxy type. This relies on the constructor
            // having received a native AlignmentProxy.
            return (Bentley.Cif.GeometryModel.SDK.AlignmentProxy*)base.GetNativeP();
            }
        }

    }
