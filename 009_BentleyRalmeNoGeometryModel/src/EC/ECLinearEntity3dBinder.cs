/*
 * Builds and caches the lightweight EC class "LinearEntity3d" and wires it to LinearEntity3d
 * objects: a native-capable flag, dirty checking, two relationships and access to the underlying
 * LinearElement geometry. The EC layer drives dirty checking in three steps. GetSnapShot captures
 * the entity's geometry and persistence state, SnapShot.IsDifferent compares that capture with the
 * live object, and RestoreObjectFrom puts the capture back. CopyContent synchronizes one entity's
 * geometry proxy from another's, and Dispose disposes the entity. The relationship delegates map a
 * relationship name to the matching holder or list field.
 */
using System;
using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.LinearGeometry;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    public class ECLinearEntity3dBinder
    {
        private const String CLASS_LinearEntity3d = "LinearEntity3d";

        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    m_class = ModelLightweightClass.Create<LinearEntity3d>(CLASS_LinearEntity3d, ECLinearEntityBinder.Class, false, LinearEntity3d.Create);

                    ECHelpers.SetClassCanBeNative(m_class);

                    m_class.SetDirtyCheckingDelegates(GetSnapShot, CopyContent, Dispose);

                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                    m_class.SetObjectListDelegates(SetObjectListHolder, GetObjectListHolder);

                    // Exposes the entity's geometry as LinearElement extended data, read and
                    // written through LinearElementDataProxy.
                    m_class.SetExtendedData<LinearElement>(new LinearElementDataProxy());

                }

                return m_class;
            }
        }

        /// <summary>
        /// An object that is not a LinearEntity3d reads as null geometry and ignores writes.
        /// </summary>
        private class LinearElementDataProxy : ObjectExtendedDataProvider<LinearElement>
        {
            protected override LinearElement _GetExtendedData(Object obj)
            {
                LinearEntity3d ecObj = obj as LinearEntity3d;

                if (ecObj != null)
                    return ecObj.BaseGeometry;

                return null;
            }
            protected override void _SetExtendedData(Object obj, LinearElement el)
            {
                LinearEntity3d ecObj = obj as LinearEntity3d;

                if (ecObj != null)
                    ecObj.AssignGeometry(el);
            }
        }

        #region ECO Specific methods
        /// <summary>
        /// Only the backward direction of DTMEntityByElementsRule__LinearEntity returns
        /// DTMPropertiesLink; every other case returns the null local.
        /// </summary>
        private static System.Collections.IList GetObjectListHolder (Object instance, DirectedRelationship relation)
        {
            IListWithProperties list = null;

            if (relation.RelationshipClass.Name == "DTMEntityByElementsRule__LinearEntity")
            {
                if (relation.RelatedDirection == RelatedInstanceDirection.Backward)
                {
                    return (instance as LinearEntity3d).DTMPropertiesLink;
                }
            }

            return list;
        }

        /// <summary>
        /// Stores the list for that relationship in either direction.
        /// </summary>
        private static void SetObjectListHolder (Object instance, DirectedRelationship relation, System.Collections.IList holder)
        {
            if (relation.RelationshipClass.Name == "DTMEntityByElementsRule__LinearEntity")
            {
                (instance as LinearEntity3d).DTMPropertiesLink = holder;
            }
        }

        /// <summary>
        /// Both directions of LinearEntity2dInPlan__LinearEntity3d_Active map to the same holder;
        /// any other name yields null.
        /// </summary>
        private static IObjectHolder GetObjectHolder (Object instance, DirectedRelationship relation)
        {
            IObjectHolder holder = null;

            if (relation.RelationshipClass.Name == "LinearEntity2dInPlan__LinearEntity3d_Active")
            {
                return (instance as LinearEntity3d).LinearEntity2dInPlanHolder;
            }

            return holder;
        }
        private static void SetObjectHolder (Object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            if (relation.RelationshipClass.Name == "LinearEntity2dInPlan__LinearEntity3d_Active")
            {
                (instance as LinearEntity3d).LinearEntity2dInPlanHolder = holder;
            }
        }
        #endregion   

        private static ObjectSnapShot GetSnapShot (Object obj)
        {
            return new SnapShot (obj as LinearEntity3d);
        }
        /// <summary>
        /// Extends the geometric entity snapshot with the geometry proxy's snapshot copy and its
        /// persistence flag.
        /// </summary>
        private class SnapShot : ECGeometricEntityBinder.SnapShot
        {
            LinearElement m_geometry;
            Boolean m_isPersistent;

            public SnapShot (LinearEntity3d ent)
                : base (ent)
            {
                m_geometry = ent.LinearElementProxy.GetForSnapshot ();
                m_isPersistent = ent.LinearElementProxy.IsPersistent;
            }

            /// <summary>
            /// If the snapshot was captured while persistent, the entity counts as changed only if
            /// its proxy is now non-persistent, and geometry is not compared. If it was captured
            /// while not persistent, the entity is changed when the current BaseGeometry is
            /// non-null and not equal to the captured geometry; a null current geometry counts as
            /// unchanged.
            /// </summary>
            public override Boolean IsDifferent(Object obj)
            {
                // A difference in base-class state returns at once, so geometry is checked only
                // when the inherited state matches.
                if (base.IsDifferent(obj))
                    return true;

                LinearEntity3d ent = (LinearEntity3d)obj;

                Boolean different = false;

                if (m_isPersistent)
                    different = (ent.LinearElementProxy.IsPersistent == false);
                else
                {
                    LinearElement geom = ent.BaseGeometry;

                    if ((geom != null) && (different == false))
                        different = m_geometry.Equals(geom) == false;
                }

                return different;
            }
            public override void RestoreObjectFrom(Object obj)
            {
                // Base state is restored first, then the proxy gets back both the captured
                // geometry and the persistence flag.
                base.RestoreObjectFrom(obj);
                LinearEntity3d ent = (LinearEntity3d)obj;
                ent.LinearElementProxy.RestoreFromSnapshot(m_geometry, m_isPersistent);
            }
        }

        private static void CopyContent (Object targetObject, Object sourceObject)
        {
            LinearElementProxy targetProxy = (targetObject as LinearEntity3d).LinearElementProxy;
            LinearElementProxy sourceProxy = (sourceObject as LinearEntity3d).LinearElementProxy;

            // A target without a proxy is left untouched.
            if (targetProxy != null)
            {
                targetProxy.Synchronize (sourceProxy);
            }
        }

        private static void Dispose (Object obj)
        {
            LinearEntity3d ent = obj as LinearEntity3d;
            ent.Dispose ();
        }
    }
}
