/*
 * Builds and caches the lightweight EC class for SuperElevationNamedEntitySet, based on the named
 * entity set embedding class. The only behaviour it adds is an object holder for one relationship.
 * Through that holder a set reaches the section rule that owns it, by way of the reverse direction
 * of SuperElevationSectionRule__SuperElevationNameSet.
 */
using System;
using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Model.EC;

namespace Bentley.RalmeNo.GeometryModel.SuperElevation.EC
{
    public class ECSuperElevationNamedEntitySetBinder
    {
        private static Objects.ModelLightweightClass m_class;
        private const string CLASS_SuperElevationNamedEntitySet = "SuperElevationNamedEntitySet";

        private ECSuperElevationNamedEntitySetBinder()
        {

        }
        public static Objects.ModelLightweightClass Class
        {
            get
            {
                // Built on the first read only. Later reads return the cached instance, so the
                // holder delegates are registered once.
                if (m_class == null)
                {
                    m_class = Objects.ModelLightweightClass.Create<SuperElevationNamedEntitySet>(CLASS_SuperElevationNamedEntitySet, Objects.ECClassBinder<Bentley.RalmeNo.Model.EC.ECNamedEntitySetEmbeddingBinder>.Class, SuperElevationNamedEntitySet.Create);

                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                }

                return m_class;
            }
        }
        private static Objects.IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
        {
            SuperElevationNamedEntitySet elSet = instance as SuperElevationNamedEntitySet;

            // Both the relationship name and the Reverse direction must match before the parent
            // rule holder is returned. Anything else, including a non-set instance, gives null.
            if (elSet != null &&
                relation.RelationshipClass.Name == "SuperElevationSectionRule__SuperElevationNameSet" &&
                relation.RelatedDirection == RelatedInstanceDirection.Reverse)
            {
                return elSet.ParentSuperElevationSectionNamedEntityRuleHolder;
            }

            return null;
        }

        private static void SetObjectHolder(object instance, DirectedRelationship relation, Objects.IObjectHolder holder)
        {
            SuperElevationNamedEntitySet elSet = instance as SuperElevationNamedEntitySet;

            // Mirrors the getter's test. The holder is stored only for the matching relationship
            // and direction, and every other call leaves the set unchanged.
            if (elSet != null &&
                relation.RelationshipClass.Name == "SuperElevationSectionRule__SuperElevationNameSet" &&
                relation.RelatedDirection == RelatedInstanceDirection.Reverse)
            {
                elSet.ParentSuperElevationSectionNamedEntityRuleHolder = holder;
            }
        }

    }
}
