/*
 * Stores ProfilePointEntity features by name, as a typed layer over FeatureNameSet.
 */
using Bentley.RalmeNo.Model;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Represents a name set of <see cref="ProfilePointEntity"/> objects. Useful for <see cref="FeaturizedEntity"/> usage.
    /// </summary>
    public class ProfilePointEntityNameSet : FeatureNameSet
    {
        #region Construction & private section
        protected ProfilePointEntityNameSet() { }

        internal static ProfilePointEntityNameSet Create()
        {
            return new ProfilePointEntityNameSet();
        }

        public ProfilePointEntity Get(string name)
        {
            // The as cast yields null when the feature stored under the name is not a
            // ProfilePointEntity.
            return base.Get(name) as ProfilePointEntity;

        }

        /// <summary>
        /// Forwards to AddFeature together with the factory the caller supplies.
        /// </summary>
        internal void Add(string name, ProfilePointEntity element, IFeatureFactory featureFactory)
        {
            AddFeature(name, element, featureFactory);
        }
        #endregion
    }
}
