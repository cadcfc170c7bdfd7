/*
 * Passes a native key station list collection to the shared iteration base.
 */
using Bentley.RalmeNo.SDK;

namespace Bentley.RalmeNo.GeometryModel.SDK
{
	internal class KeyStationListAdaptor : KeyStationListCollectionBase
	{
		public unsafe KeyStationListAdaptor(Cif.SDK.NativeKeyStationListCollection* col)
			: base(col)
		{
		}
	}
}
