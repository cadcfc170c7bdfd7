using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.Model
{
	/// <summary>
   /// Base class for feature name set.
	/// </summary>
   public abstract class FeatureNameSet : NamedEntitySetReferencing
   {
		/// <summary>
		/// Initializes a new instance of the <see cref="Bentley.RalmeNo.Model.FeatureNameSet"/> class.
		/// </summary>
      protected FeatureNameSet()
      {
      }

		/// <summary>
		/// Get a feature.
		/// </summary>
      /// <param name="name">The name.</param>
		/// <returns>An instance of FeaturizedEntity.</returns>
      protected FeaturizedEntity GetFeature(string name)
      {
			// Returns null when the name is missing or when the named entity is not a
			// FeaturizedEntity.
			return Get(name) as FeaturizedEntity;
		}

		/// <summary>
		/// Adds the feature.
		/// </summary>
      /// <param name="name">The name.</param>
		/// <param name="entity">The related entity.</param>
		/// <param name="featureFactory">The factory handling the feature.</param>
		/// <returns>The new feature.</returns>
      protected FeaturizedEntity AddFeature(string name, FeaturizedEntity entity, IFeatureFactory featureFactory)
		{
         // The feature is created lazily through the factory wrapper, and the result is null if
         // the created entity is not a FeaturizedEntity.
         return Add(name, new NamedEntityFactory(featureFactory, entity)) as FeaturizedEntity;
		}

		/// <summary>
		/// Removes the specified feature.
		/// </summary>
		/// <param name="feature">The feature.</param>
      protected void Remove(FeaturizedEntity feature)
		{
         // Removal is by name, so any entry under the same name is removed, whether or not it is
         // this instance.
         Remove(feature.Name);
		}

      private class NamedEntityFactory : INamedEntityFactory
	   {
         private IFeatureFactory m_featureFactory;
         private FeaturizedEntity m_entity;
		   public NamedEntityFactory (IFeatureFactory factory, FeaturizedEntity entity)
		   {
			   m_featureFactory = factory;
			   m_entity = entity;
		   }
		   #region INamedEntityFactory Members

		   public INamedEntity CreateEntity()
		   {
			   // Every call creates a new feature for the same related entity.
			   return m_featureFactory.CreateFeature(m_entity);
		   }
         public string Suffix
         {
            get
            {
               // A null suffix adds nothing to feature names.
               return null;
            }
         }
		   #endregion
	   }
   }
}
