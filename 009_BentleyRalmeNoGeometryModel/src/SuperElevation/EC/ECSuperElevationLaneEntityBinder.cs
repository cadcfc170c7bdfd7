/*
 * Builds, on first use, the lightweight EC class for SuperElevationLaneEntity, derived from
 * ECClassBinder<ECNamedEntityReferencedBinder>.Class and created through
 * SuperElevationLaneEntity.Create. As in the sibling binders, change tracking compares and
 * restores only TouchCount. The class also registers object-holder delegates that let the EC layer
 * store and fetch the entity's related-object holders by relationship. Both delegates route on the
 * relationship class name. GeometricSpace__GeometricEntity goes to SuperElevationSpaceHolder, and
 * SuperElevationLaneEntity__SuperElevationLaneEntityRule goes to
 * SuperElevationLaneEntityRuleHolder only in the forward direction. The getter and setter must
 * keep the same routing, or a holder that was stored could not be read back.
 */
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.GeometryModel.SuperElevation.EC
    {
    public class ECSuperElevationLaneEntityBinder
        {
        private const string CLASS_SuperElevationLaneEntity = "SuperElevationLaneEntity";
        private static ModelLightweightClass m_class;

        /// <summary>
        /// Unlike the sibling binders, this snapshot is built from a bare count and exposes it, so
        /// code outside the snapshot can compare or restore it.
        /// </summary>
        private class SnapShot : ObjectSnapShot
            {
            #region Constructors (1) 

            public SnapShot(int touchCount)
                {
                m_touchCount = touchCount;
                }

            #endregion Constructors 

            #region Properties (1) 

            public int TouchCount
                {
                get { return m_touchCount; }
                set { m_touchCount = value; }
                }

            #endregion Properties 

            #region Methods (2) 

            public override bool IsDifferent(object obj)
                {
                SuperElevationLaneEntity e = (SuperElevationLaneEntity)obj;
                return (m_touchCount != e.TouchCount);
                }

            public override void RestoreObjectFrom(object obj)
                {
                SuperElevationLaneEntity e = (SuperElevationLaneEntity)obj;
                e.TouchCount = this.m_touchCount;
                }
            #endregion Methods 

            private int m_touchCount;
            }

        /// <summary>
        /// Reads TouchCount at the moment of the call; later touches on the entity then show up as
        /// a difference.
        /// </summary>
        private static ObjectSnapShot GetSnapShot(object obj)
            {
            return new SnapShot(((SuperElevationLaneEntity)obj).TouchCount);
            }

        /// <summary>
        /// Reports a change only when a snapshot is given and its saved count differs from the
        /// entity's count. A null snapshot always gives false.
        /// </summary>
        private static bool IsDirty(object obj, object snapShot)
            {
            SuperElevationLaneEntity ent = (SuperElevationLaneEntity)obj;
            bool isDirty = false;
            if (snapShot != null)
                isDirty = (((SnapShot)snapShot).TouchCount != ent.TouchCount);

            return isDirty;
            }

        private static void CopyContent(object targetObject, object sourceObject)
            {
            }

        /// <summary>
        /// Writes the saved count back onto the entity; the cast throws if the snapshot was made by
        /// another binder.
        /// </summary>
        private static void RestoreFromSnapshot(object obj, object snapshot)
            {
            SuperElevationLaneEntity e = (SuperElevationLaneEntity)obj;
            SnapShot ss = (SnapShot)snapshot;
            e.TouchCount = ss.TouchCount;
            }

        private static void Dispose(object obj)
            {
            }

        private ECSuperElevationLaneEntityBinder() { }

        /// <summary>
        /// Returns lightweight class used for lightweight reading/writing of SuperElevationLaneEntity
        /// </summary>
        public static LightweightClass Class
            {
            get
                {
                // Order of setup: dirty-checking delegates, the graphic attribute, then the holder
                // delegates, all before the class is cached and returned.
                if (m_class == null)
                    {
                    // The base here is the referenced named-entity class, not the superelevation
                    // named-entity base used by the shoulder and control-line binders.
                    m_class = ModelLightweightClass.Create<SuperElevationLaneEntity>(CLASS_SuperElevationLaneEntity, ECClassBinder<ECNamedEntityReferencedBinder>.Class, SuperElevationLaneEntity.Create);
                    m_class.SetDirtyCheckingDelegates(GetSnapShot, CopyContent, Dispose);

                    ECHelpers.SetClassIsGraphicAttribute(m_class);

                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                    }

                return m_class;
                }
            }

        /// <summary>
        /// Returns null for any other relationship name, and for the rule relationship in a
        /// direction other than forward. Example: a
        /// SuperElevationLaneEntity__SuperElevationLaneEntityRule relation with a backward
        /// direction hits the break and returns null. If the instance is not a lane entity, a
        /// matching case throws NullReferenceException.
        /// </summary>
        private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
            {
            IObjectHolder holder = null;

            SuperElevationLaneEntity ent = instance as SuperElevationLaneEntity;

            switch (relation.RelationshipClass.Name)
                {
                case "GeometricSpace__GeometricEntity":
                    return ent.SuperElevationSpaceHolder;
                case "SuperElevationLaneEntity__SuperElevationLaneEntityRule":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        return ent.SuperElevationLaneEntityRuleHolder;
                    break;
                }
            return holder;
            }

        /// <summary>
        /// A non-lane instance is ignored. For unknown relationships, or the rule relationship in a
        /// direction other than forward, the holder is dropped without being stored.
        /// </summary>
        private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
            {
            SuperElevationLaneEntity ent = instance as SuperElevationLaneEntity;

            if (ent != null)
                {
                switch (relation.RelationshipClass.Name)
                    {
                    case "GeometricSpace__GeometricEntity":
                        ent.SuperElevationSpaceHolder = holder;
                        break;
                    case "SuperElevationLaneEntity__SuperElevationLaneEntityRule":
                        if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                            ent.SuperElevationLaneEntityRuleHolder = holder;
                        break;
                    }
                }
            }
        }
    }
