/*
 * Builds, on first use, the lightweight EC class for SuperElevationSectionNamedEntity on top of
 * the class from ECFeaturizedEntityBinder, and marks it as a graphic attribute. It exposes one
 * string property, XmlFragment, which reads and writes the entity's XmlComputationFragment through
 * tag-switched delegates. Dirty checking uses a snapshot of TouchCount alone, so the snapshot
 * compares and restores no fragment text. The object holder delegates store the entity's
 * section-rule holder for the forward direction of the
 * SuperElevationSection__SuperElevationSectionRule relationship.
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
    public class ECSuperElevationSectionNamedEntityBinder
    {
        /// <summary>
        /// The single tag, 0, is passed when XmlFragment is registered and comes back as
        /// propertyData in the string delegates.
        /// </summary>
        enum PropertyIndex
        {
            XmlFragment = 0
        }

        /// <summary>
        /// Null until Class is first read, then reused for every later read.
        /// </summary>
        static ModelLightweightClass m_class = null;

        const string CLASS_SuperSectionEntity = "SuperElevationSectionNamedEntity";
        const string PROP_XmlFragment = "XmlFragment";

        private ECSuperElevationSectionNamedEntityBinder ()
        {
        }

        public static ModelLightweightClass Class
        {
            get
            {
                if (null == m_class)
                {
                    m_class = ModelLightweightClass.Create<SuperElevationSectionNamedEntity> (CLASS_SuperSectionEntity, ECClassBinder<ECFeaturizedEntityBinder>.Class, SuperElevationSectionNamedEntity.Create);
                    ECHelpers.SetClassIsGraphicAttribute (m_class);

                    // Snapshot, copy and dispose delegates, in that order. The copy and dispose
                    // delegates are empty.
                    m_class.SetDirtyCheckingDelegates (GetSnapShot, CopyContent, Dispose);

                    LightweightStringType txtType = new LightweightStringType (GetStringDelegate, SetStringDelegate);
                    // The EC name XmlFragment maps to the entity member XmlComputationFragment
                    // through the delegates below.
                    m_class.Add (new LightweightProperty (PROP_XmlFragment, txtType, (int)PropertyIndex.XmlFragment));

                    m_class.SetObjectHolderDelegates (SetObjectHolder, GetObjectHolder);
                }
                return m_class;
            }
        }

        static ObjectSnapShot GetSnapShot (object obj)
        {
            return new SnapShot ((SuperElevationSectionNamedEntity)obj);
        }

        static void CopyContent (object targetObject, object sourceObject)
        {
        }

        static void Dispose (object obj)
        {
            // no dispose code, since no statics
        }

        /// <summary>
        /// Returns SuperElevationSectionNamedEntityRuleHolder only for a
        /// SuperElevationSectionNamedEntity, the exact relationship name and the Forward direction.
        /// Otherwise it returns null.
        /// </summary>
        static IObjectHolder GetObjectHolder (object instance, DirectedRelationship relation)
        {
            SuperElevationSectionNamedEntity targetObj = instance as SuperElevationSectionNamedEntity;
            if (null != targetObj)
            {
                if (relation.RelationshipClass.Name == "SuperElevationSection__SuperElevationSectionRule")
                {
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        return targetObj.SuperElevationSectionNamedEntityRuleHolder;
                }
            }
            return null;
        }

        /// <summary>
        /// Same test as GetObjectHolder. A holder for any other relationship or direction is
        /// dropped.
        /// </summary>
        static void SetObjectHolder (object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            SuperElevationSectionNamedEntity targetObj = instance as SuperElevationSectionNamedEntity;
            if (null != targetObj)
            {
                if (relation.RelationshipClass.Name == "SuperElevationSection__SuperElevationSectionRule")
                {
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        targetObj.SuperElevationSectionNamedEntityRuleHolder = holder;
                }
            }
        }

        /// <summary>
        /// Returns XmlComputationFragment as stored. An unknown tag gives string.Empty.
        /// </summary>
        static string GetStringDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.XmlFragment:
                    {
                        return (instanceData as SuperElevationSectionNamedEntity).XmlComputationFragment;
                    }
            }
            return string.Empty;
        }

        /// <summary>
        /// Stores the value unchanged. This delegate does not touch TouchCount, so the write alone
        /// does not change what SnapShot compares.
        /// </summary>
        static void SetStringDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, string value)
        {
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.XmlFragment:
                    {
                        (instanceData as SuperElevationSectionNamedEntity).XmlComputationFragment = value;
                    }
                    break;
            }
        }

        /// <summary>
        /// Records TouchCount when created. IsDifferent is true when the counter differs from that
        /// value, and RestoreObjectFrom writes it back.
        /// </summary>
        class SnapShot : ObjectSnapShot
        {
            int m_touchCount;
            public SnapShot (SuperElevationSectionNamedEntity ent)
            {
                m_touchCount = ent.TouchCount;
            }

            public override bool IsDifferent (object obj)
            {
                SuperElevationSectionNamedEntity ent = (SuperElevationSectionNamedEntity)obj;
                return (m_touchCount != ent.TouchCount);
            }

            public override void RestoreObjectFrom (object obj)
            {
                SuperElevationSectionNamedEntity ent = (SuperElevationSectionNamedEntity)obj;
                ent.TouchCount = m_touchCount;
            }
        }
    }
}
