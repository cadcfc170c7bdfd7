/*
 * Builds, on first use, the lightweight EC class for SuperElevationNamedEntity on top of the class
 * from ECNamedEntityEmbeddedBinder, and marks it as a graphic attribute. It adds no properties of
 * its own. The dirty-checking snapshot records only the entity's TouchCount, so both change
 * detection and restore go through that counter alone. The object holder delegates store the
 * entity's rule holder for the forward direction of the SuperElevation__SuperElevationRule
 * relationship.
 */
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Model.EC;

namespace Bentley.RalmeNo.GeometryModel.SuperElevation.EC
{
    public class ECSuperElevationNamedEntityBinder
    {
        /// <summary>
        /// Null until Class is first read, then reused for every later read.
        /// </summary>
        static ModelLightweightClass m_class = null;

        const string CLASS_SuperElevationEntity = "SuperElevationNamedEntity";

        private ECSuperElevationNamedEntityBinder ()
        {
        }

        public static ModelLightweightClass Class
        {
            get
            {
                if (null == m_class)
                {
                    m_class = ModelLightweightClass.Create<SuperElevationNamedEntity> (CLASS_SuperElevationEntity, ECClassBinder<ECNamedEntityEmbeddedBinder>.Class, SuperElevationNamedEntity.Create);
                    ECHelpers.SetClassIsGraphicAttribute (m_class);

                    // The three delegates are taken as snapshot, copy, then dispose.
                    m_class.SetDirtyCheckingDelegates (GetSnapShot, CopyContent, Dispose);
                    m_class.SetObjectHolderDelegates (SetObjectHolder, GetObjectHolder);
                }
                return m_class;
            }
        }

        static ObjectSnapShot GetSnapShot (object obj)
        {
            return new SnapShot ((SuperElevationNamedEntity)obj);
        }

        /// <summary>
        /// Empty, so this delegate copies nothing from the source object to the target.
        /// </summary>
        static void CopyContent (object targetObject, object sourceObject)
        {
        }

        static void Dispose (object obj)
        {
            // no dispose code, since no statics
        }

        /// <summary>
        /// Returns SuperElevationNamedEntityRuleHolder only for a SuperElevationNamedEntity, the
        /// SuperElevation__SuperElevationRule relationship and the Forward direction. Everything
        /// else returns null.
        /// </summary>
        static IObjectHolder GetObjectHolder (object instance, DirectedRelationship relation)
        {
            SuperElevationNamedEntity targetObj = instance as SuperElevationNamedEntity;
            if (null != targetObj)
            {
                if (relation.RelationshipClass.Name == "SuperElevation__SuperElevationRule")
                {
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        return targetObj.SuperElevationNamedEntityRuleHolder;
                }
            }
            return null;
        }

        /// <summary>
        /// Same test as GetObjectHolder. A non-matching holder is dropped.
        /// </summary>
        static void SetObjectHolder (object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            SuperElevationNamedEntity targetObj = instance as SuperElevationNamedEntity;
            if (null != targetObj)
            {
                if (relation.RelationshipClass.Name == "SuperElevation__SuperElevationRule")
                {
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        targetObj.SuperElevationNamedEntityRuleHolder = holder;
                }
            }
        }

        /// <summary>
        /// Captures TouchCount at creation. The entity's other state is not recorded.
        /// </summary>
        class SnapShot : ObjectSnapShot
        {
            int m_touchCount;
            public SnapShot (SuperElevationNamedEntity ent)
            {
                m_touchCount = ent.TouchCount;
            }

            /// <summary>
            /// Reports a difference whenever the counter has moved in either direction. For
            /// example, captured 3 and now 4 gives true, while captured 3 and still 3 gives false.
            /// </summary>
            public override bool IsDifferent (object obj)
            {
                SuperElevationNamedEntity ent = (SuperElevationNamedEntity)obj;
                return (m_touchCount != ent.TouchCount);
            }

            /// <summary>
            /// Puts back only the captured counter value.
            /// </summary>
            public override void RestoreObjectFrom (object obj)
            {
                SuperElevationNamedEntity ent = (SuperElevationNamedEntity)obj;
                ent.TouchCount = m_touchCount;
            }
        }
    }
}
