/*
 * Keeps PointFeaturizedEntity objects by name, giving lazy typed enumeration, an as-cast lookup
 * that yields null for items of another type, and internal adds that store either the entity or
 * the feature an IFeatureFactory creates from it.
 */
using Bentley.RalmeNo.Model;
using System.Collections.Generic;

namespace Bentley.RalmeNo.GeometryModel
    {
    public class PointEntityNameSet : NamedEntitySetReferencing
        {
        protected PointEntityNameSet ()
            {
            }

        internal static PointEntityNameSet Create ()
            {
            return new PointEntityNameSet ();
            }
        /// <summary>
        /// foreach casts every item, so a stored object that is not a PointFeaturizedEntity throws
        /// InvalidCastException during iteration.
        /// </summary>
        public IEnumerable<PointFeaturizedEntity> GetEntities ()
            {
            foreach (PointFeaturizedEntity ts in this)
                {
                yield return ts;
                }
            }
        public PointFeaturizedEntity Get (string name)
            {
            return base.Get (name) as PointFeaturizedEntity;
            }
        internal void Add (string name, PointFeaturizedEntity element)
            {
            base.Add (name, element);
            }

        internal void Add (string name, PointFeaturizedEntity element, IFeatureFactory factory)
            {
            var result = factory.CreateFeature (element);
            base.Add (name, result);
            }
        }
    }
