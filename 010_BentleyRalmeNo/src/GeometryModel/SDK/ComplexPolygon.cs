namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Managed view of a native complex polygon; instances come only from the SDK, since the
    /// constructor is not public.
    /// </summary>
    public abstract class ComplexPolygon : FeaturizedModelEntity
    {
        #region Constructor
        /// <summary>
        /// The constructor is internal since there are no legal ways by the customer to create a complexpolygon object.
        /// </summary>
		protected internal unsafe ComplexPolygon(Bentley.Cif.GeometryModel.SDK.ComplexPolygon* native) : base((Bentley.Cif.SDK.ConsensusItem*)native)
		{}
        #endregion
        
		#region native
		/// <summary>
		/// Returns the same native object held by the base class, cast back to the polygon type;
		/// the pointer is valid only while this wrapper is alive.
		/// </summary>
		internal unsafe Bentley.Cif.GeometryModel.SDK.ComplexPolygon* GetNativeP()
		{
			return (Bentley.Cif.GeometryModel.SDK.ComplexPolygon*)m_native;
		}
		#endregion
	}
}
