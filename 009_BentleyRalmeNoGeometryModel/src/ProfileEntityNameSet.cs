/*
 * Gives typed access to a named set of ProfileEntity features. Get casts the base lookup to
 * ProfileEntity, and Add passes straight through to AddFeature.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    // Named sets are collections of related Feature instances that are given unique names.
    public class ProfileEntityNameSet : Bentley.RalmeNo.Model.FeatureNameSet
    {
        protected ProfileEntityNameSet()
            : base()
        {
        }

        internal static ProfileEntityNameSet Create()
        {
            ProfileEntityNameSet result = new ProfileEntityNameSet();
            return result;
        }

        public ProfileEntity Get(string name)
        {
            // The as cast gives null rather than throwing when nothing is found or the found
            // feature is not a ProfileEntity.
            return base.Get(name) as Bentley.RalmeNo.GeometryModel.ProfileEntity;
        }

        internal void Add(string name, Bentley.RalmeNo.GeometryModel.ProfileEntity element, Bentley.RalmeNo.Model.IFeatureFactory featureFactory)
        {
            AddFeature(name, element, featureFactory);
        }
    }
}
