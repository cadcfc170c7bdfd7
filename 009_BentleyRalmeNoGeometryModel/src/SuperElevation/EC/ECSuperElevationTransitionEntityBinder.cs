/*
 * Builds and caches the lightweight EC class for SuperElevationTransitionEntity, based on the
 * generic entity class. It registers dirty-checking delegates, one string property "Name" backed
 * by InternalName, and holders for two relationships. Dirty checking compares the entity's
 * TouchCount against a snapshot taken earlier. The holder delegates link the transition back to
 * the named entity rule whose list contains it, and forward to a transition rule.
 */
using System;
using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.GeometryModel.SuperElevation.EC
{
    internal class ECSuperElevationTransitionEntityBinder
    {
        private static Objects.ModelLightweightClass m_class;
        private const string CLASS_SuperTransitionEntity = "SuperTransitionEntity";
        private const string PROP_SuperTransitionEntity_Name = "SuperTransitionEntity_Name";

        private ECSuperElevationTransitionEntityBinder()
        {
        }
        /// <summary>
        /// Captures the entity's current TouchCount for a later comparison. The cast requires the
        /// object to be a SuperElevationTransitionEntity.
        /// </summary>
        private static Objects.ObjectSnapShot GetSnapShot(object obj)
        {
            return new SnapShot((SuperElevationTransitionEntity)obj);
        }
        private static void CopyContent(object targetObject, object sourceObject)
        {
        }

        private static void Dispose(object obj)
        {
        }

        /// <summary>
        /// Records only TouchCount, so change detection and restore depend on that one counter.
        /// </summary>
        private class SnapShot : Objects.ObjectSnapShot
        {
            private int m_touchCount;

            public SnapShot(SuperElevationTransitionEntity ent)
            {
                m_touchCount = ent.TouchCount;
            }
            public override bool IsDifferent(object obj)
            {
                SuperElevationTransitionEntity ent = (SuperElevationTransitionEntity)obj;
                // An object counts as changed whenever its TouchCount differs from the captured
                // value. For example, 3 at snapshot time and 4 now gives true, and 3 and 3 gives
                // false.
                return ! (m_touchCount == ent.TouchCount);
            }
            /// <summary>
            /// Restoring writes back only the captured TouchCount. With a snapshot of 3 and a
            /// current value of 5, the entity ends at 3 and no other field is touched.
            /// </summary>
            public override void RestoreObjectFrom(object obj)
            {
                ((SuperElevationTransitionEntity)obj).TouchCount = m_touchCount;
            }
        }

        public static Objects.ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    m_class = Objects.ModelLightweightClass.Create<SuperElevationTransitionEntity>(CLASS_SuperTransitionEntity, RalmeNo.Objects.ECClassBinder<Bentley.RalmeNo.Model.EC.ECEntityBinder>.Class, SuperElevationTransitionEntity.Create);

                    // The snapshot, copy and dispose callbacks are handed to the class here, so
                    // dirty checking runs through GetSnapShot and SnapShot.
                    m_class.SetDirtyCheckingDelegates(GetSnapShot, CopyContent, Dispose);

                    Bentley.ECObjects.Lightweight.LightweightStringType stringType = new Bentley.ECObjects.Lightweight.LightweightStringType(GetStringDelegate, SetStringDelegate);

                    m_class.Add(new Bentley.ECObjects.Lightweight.LightweightProperty(PROP_SuperTransitionEntity_Name, stringType, PropertyIndex.Name));

                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                }

                return m_class;
            }
        }

        private static string GetStringDelegate(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal)
        {
            PropertyIndex idx = (PropertyIndex)((int)propertyData);
            switch (idx)
            {
                case PropertyIndex.Name:
                    // The EC "Name" property reads InternalName directly. instanceData must be a
                    // SuperElevationTransitionEntity.
                    return (instanceData as SuperElevationTransitionEntity).InternalName;
                default:
                    break;
            }
            // Any index other than Name yields an empty string rather than null.
            return string.Empty;
        }

        private static void SetStringDelegate(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal, string value)
        {
            PropertyIndex idx = (PropertyIndex)((int)propertyData);
            switch (idx)
            {
                // Writing Name replaces InternalName with the value as given. An unknown index is
                // ignored.
                case PropertyIndex.Name:
                    (instanceData as SuperElevationTransitionEntity).InternalName = value;
                    break;
                default:
                    break;
            }
        }

        private static Objects.IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
        {
            SuperElevationTransitionEntity elSet = instance as SuperElevationTransitionEntity;

            if (elSet != null)
            {
                // Each relationship is accepted in one direction only. A matching name with the
                // wrong direction falls through to break and ends at the null below.
                switch (relation.RelationshipClass.Name)
                {
                    case "SuperElevationRule__SuperElevationTransition":
                        // Reverse SuperElevationRule__SuperElevationTransition is the
                        // single-valued end. On the rule's side the forward direction of the same
                        // relationship is a list of transitions.
                        if (relation.RelatedDirection == RelatedInstanceDirection.Reverse)
                        {
                            return elSet.SuperElevationNamedEntityRuleHolder;
                        }
                        break;
                    case "SuperElevationTransition__SuperElevationTransitionRule":
                        // Forward SuperElevationTransition__SuperElevationTransitionRule leads
                        // from the transition to its transition rule holder.
                        if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        {
                            return elSet.SuperElevationTransitionEntityRuleHolder;
                        }
                        break;
                }
            }

            return null;
        }

        private static void SetObjectHolder(object instance, DirectedRelationship relation, Objects.IObjectHolder holder)
        {
            SuperElevationTransitionEntity elSet = instance as SuperElevationTransitionEntity;

            if (elSet != null)
            {
                switch (relation.RelationshipClass.Name)
                {
                    case "SuperElevationRule__SuperElevationTransition":
                        if (relation.RelatedDirection == RelatedInstanceDirection.Reverse)
                        {
                            elSet.SuperElevationNamedEntityRuleHolder = holder;
                        }
                        break;
                    case "SuperElevationTransition__SuperElevationTransitionRule":
                        if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        {
                            elSet.SuperElevationTransitionEntityRuleHolder = holder;
                        }
                        break;
                }
            }

        }

        /// <summary>
        /// Name is 0, the value passed as propertyData to the string delegates.
        /// </summary>
        private enum PropertyIndex
        {
            Name,
        }
    }
}
