/*
 * Passes a native featurized collection to the shared wrapper for iteration and disposal.
 */
using Bentley.RalmeNo.SDK;

namespace Bentley.RalmeNo.GeometryModel.SDK
{
	internal class FeaturizedModelEntityAdaptor : FeaturizedCollectionWrapper
	{
		public unsafe FeaturizedModelEntityAdaptor(Cif.SDK.NativeFeaturizedCollection* col)
			: base(col)
		{
		}
	}
}
