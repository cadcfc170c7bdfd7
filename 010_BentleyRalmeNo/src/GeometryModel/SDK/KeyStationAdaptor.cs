/*
 * Hands a native key station collection pointer to the base enumerator, adding nothing else.
 */
namespace Bentley.RalmeNo.GeometryModel.SDK
{
	class KeyStationAdaptor : Bentley.RalmeNo.SDK.NativeKeyStationEnumeratorBase
	{
        #region ctors/dtors
        public unsafe KeyStationAdaptor(Cif.SDK.NativeKeyStationCollection* col) : base(col)
        {
        }
        #endregion
  
	}
}
