/*
 * Builds, on first use, the lightweight EC class for SuperElevationSectionNamedEntitySet on top of
 * the class from ECNamedEntitySetReferencingBinder. It adds no properties and sets no
 * dirty-checking delegates. Its only extra behaviour is the object holder pair, which reads or
 * stores the set's ParentHolder for the Backward direction of the
 * GeometricModel__SuperElevationSectionNameSet relationship.
 */
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model.EC;

namespace Bentley.RalmeNo.GeometryModel.SuperElevation.EC
{
    public class ECSuperElevationSectionNamedEntitySetBinder
    {
        /// <summary>
        /// Null until Class is first read, then reused for every later read.
        /// </summary>
        static Objects.ModelLightweightClass m_class = null;

        const string CLASS_SuperElevationSectionNamedEntitySet = "SuperElevationSectionNamedEntitySet";

        private ECSuperElevationSectionNamedEntitySetBinder ()
        {
        }

        public static Objects.ModelLightweightClass Class
        {
            get
            {
                if (null == m_class)
                {
                    m_class = ModelLightweightClass.Create<SuperElevationSectionNamedEntitySet> (CLASS_SuperElevationSectionNamedEntitySet,
                                                              ECClassBinder<ECNamedEntitySetReferencingBinder>.Class, SuperElevationSectionNamedEntitySet.Create);
                    // These delegates are the only behaviour this class adds beyond its base and
                    // factory.
                    m_class.SetObjectHolderDelegates (SetObjectHolder, GetObjectHolder);
                }
                return m_class;
            }
        }

        /// <summary>
        /// Returns ParentHolder only when the instance is a SuperElevationSectionNamedEntitySet,
        /// the relationship name matches exactly and the direction is Backward. Any other case
        /// returns null, including the Forward direction of the same relationship.
        /// </summary>
        static IObjectHolder GetObjectHolder (object instance, DirectedRelationship relation)
        {
            SuperElevationSectionNamedEntitySet targetObj = instance as SuperElevationSectionNamedEntitySet;
            if (null != targetObj)
            {
                if (relation.RelationshipClass.Name == "GeometricModel__SuperElevationSectionNameSet")
                {
                    if (relation.RelatedDirection == RelatedInstanceDirection.Backward)
                        return targetObj.ParentHolder;
                }
            }
            return null;
        }

        /// <summary>
        /// Uses the same three checks as GetObjectHolder. If any check fails, the holder is not
        /// stored and the set is left unchanged.
        /// </summary>
        static void SetObjectHolder (object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            SuperElevationSectionNamedEntitySet targetObj = instance as SuperElevationSectionNamedEntitySet;
            if (null != targetObj)
            {
                if (relation.RelationshipClass.Name == "GeometricModel__SuperElevationSectionNameSet")
                {
                    if (relation.RelatedDirection == RelatedInstanceDirection.Backward)
                        targetObj.ParentHolder = holder;
                }
            }
        }

    }
}
