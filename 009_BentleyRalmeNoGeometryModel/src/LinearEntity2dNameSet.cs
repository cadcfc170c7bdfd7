/*
 * Gives typed access to a named set of LinearEntity2dInSection features. Get returns null both
 * when the name is absent and when the name belongs to a feature of another type. Add passes
 * straight through to the base AddFeature.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    // Named sets are collections of related Feature instances that are given unique names.
    public class LinearEntity2dNameSet : Bentley.RalmeNo.Model.FeatureNameSet
    {
        protected LinearEntity2dNameSet()
            : base()
        {
        }

        internal static LinearEntity2dNameSet Create()
        {
            LinearEntity2dNameSet result = new LinearEntity2dNameSet();
            return result;
        }

        public LinearEntity2dInSection Get(string name)
        {
            Bentley.RalmeNo.Model.FeaturizedEntity feature = GetFeature(name);
            if (feature == null)
            {
                return null;
            }

            // The as cast gives null rather than throwing when the named feature is some other
            // FeaturizedEntity.
            return feature as Bentley.RalmeNo.GeometryModel.LinearEntity2dInSection;
        }

        internal void Add(string name, Bentley.RalmeNo.GeometryModel.LinearEntity2dInSection element, Bentley.RalmeNo.Model.IFeatureFactory featureFactory)
        {
            AddFeature(name, element, featureFactory);
        }
    }
}
