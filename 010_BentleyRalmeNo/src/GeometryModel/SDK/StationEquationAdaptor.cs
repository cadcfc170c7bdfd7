/*
 * Passes a native station equation collection to the shared iteration base.
 */
using Bentley.RalmeNo.SDK;

namespace Bentley.RalmeNo.GeometryModel.SDK
{
	internal class StationEquationAdaptor : StationEquationCollectionBase
	{
		public unsafe StationEquationAdaptor(Cif.SDK.NativeStationEquationCollection* col)
			: base(col)
		{
		}
	}
}
