/*
 * Hands a native conic slope collection pointer to the base enumerator, adding nothing else.
 */
namespace Bentley.RalmeNo.GeometryModel.SDK
{
    class ConicSlopeAdaptor : Bentley.RalmeNo.SDK.NativeConicSlopeEnumeratorBase
    {
        #region ctors/dtors
        public unsafe ConicSlopeAdaptor(Cif.SDK.NativeConicSlopeCollection* col) : base(col)
        {
        }
        #endregion
       
    }
}
