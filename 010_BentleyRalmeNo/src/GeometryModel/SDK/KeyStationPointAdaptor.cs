/*
 * Passes a native key station point collection to the shared iteration base.
 */
using Bentley.RalmeNo.SDK;

namespace Bentley.RalmeNo.GeometryModel.SDK
{
	internal class KeyStationPointAdaptor : KeyStationPointCollectionBase
	{
		public unsafe KeyStationPointAdaptor(Cif.SDK.NativeKeyStationPointCollection* col)
			: base(col)
		{
		}
	}
}
