/*
 * Binds LinearEntity2d to an EC lightweight class derived from the linear-entity class. It exposes
 * TagOn and TagOff as Int32 properties and ReverseStatus as a Boolean property, each through
 * delegates that switch on the PropertyIndex stored as property data. Relationships are mapped by
 * name and direction to holders or lists. Dirty checking uses SnapShot objects, which capture
 * geometry, a persistence flag and touch counters; IsDifferent later compares these against the
 * live entity, and RestoreObjectFrom writes them back. Persistence bags, a transaction-flag reset
 * and a LinearElement extended-data provider complete the binding.
 */
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Solver;
using Bentley.RalmeNo.LinearGeometry;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using Bentley.RalmeNo.GeometryModel;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    #region ECLinearEntity2dBinder
    public class ECLinearEntity2dBinder : ECClassBinder<ECLinearEntity2dBinder>
    {
        #region Fields

        /// <summary>
        /// Name returned by ClassName, used when the binder registers the class.
        /// </summary>
        private const string CLASS_LinearEntity2d = "LinearEntity2d";

        /// <summary>
        /// Property names registered in SetupClass, each paired with the PropertyIndex value of the
        /// same name.
        /// </summary>
        private const string PROP_LinearEntity2d_TagOn = "TagOn";
        private const string PROP_LinearEntity2d_TagOff = "TagOff";
        private const string PROP_LinearEntity2d_ReverseStatus = "ReverseStatus";
        #endregion

        #region ECClassBinder

        protected override string ClassName
        {
            get { return CLASS_LinearEntity2d; }
        }

        protected override void DoCreateClass()
        {
            // Registers the abstract class under the class exposed by ECLinearEntityBinder, with
            // UnknownSubstitute.Create as the factory for concrete instances.
            CreateAbstractClass<LinearEntity2d, UnknownSubstitute>(ECLinearEntityBinder.Class, UnknownSubstitute.Create);
        }

        protected override void SetupClass(ModelLightweightClass lwClass)
        {
            Debug.Assert(null != lwClass);

            // Integer type
            LightweightInt32Type integerType = new LightweightInt32Type(GetInt32Delegate, SetInt32Delegate);

            LightweightProperty property = new LightweightProperty(PROP_LinearEntity2d_TagOn, integerType, PropertyIndex.TagOn);
            lwClass.Add(property);

            property = new LightweightProperty(PROP_LinearEntity2d_TagOff, integerType, PropertyIndex.TagOff);
            lwClass.Add(property);

            // SetObjectHolderDelegate (LinearEntity2d__IntervalDefinition, LinearEntity2d__IntervalDefinitionRule and the backward side of the interval relationships)
            lwClass.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);

            // SetObjectListDelegate (LinearEntity2d__LinearEntity2d_Interval and LinearEntity2d__LinearEntity2d_IntervalPool)
            lwClass.SetObjectListDelegates(SetObjectList, GetObjectList);

            // Bool type
            LightweightBooleanType.ValueDelegate getBoolValue = GetBoolDelegate;
            LightweightBooleanType.SetDelegate setBoolValue = SetBoolDelegate;

            // This Boolean type is used only by ReverseStatus.
            LightweightBooleanType boolType = new LightweightBooleanType(getBoolValue, setBoolValue); 

            // Add ReverseStatus
            property = new LightweightProperty(PROP_LinearEntity2d_ReverseStatus, boolType, PropertyIndex.ReverseStatus);
            lwClass.Add(property);

            // SetDirtyCheckingDelegates
            lwClass.SetDirtyCheckingDelegates(GetSnapShot, CopyContent, Dispose);

            // SetReset
            lwClass.SetResetTransactionFlagsDelegates(ResetTransactionFlags);

            // Setup persistence.
            lwClass.SetPersistenceDelegates(SetPersistentProxy, GetProxyForPersistence);

            // Add geometry extended data provider.
            lwClass.SetExtendedData<LinearElement>(new LinearElementDataProxy());
        }
        #endregion

        #region Bool handlers

        // Applies to ReverseStatus
        private static void SetBoolDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, bool value)
        {
            // Only ReverseStatus is writable here; any other index is ignored.
            switch ((PropertyIndex) propertyData)
            {
                case PropertyIndex.ReverseStatus:
                    (instanceData as LinearEntity2d).ReverseStatus = value;
                    break;
                default:
                    break;
            }
        }

        // Applies to ReverseStatus
        private static bool GetBoolDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            // Returns ReverseStatus for its index and false for any other, so an unknown index
            // reads the same as a real false value.
            switch ((PropertyIndex) propertyData)
            {
                case PropertyIndex.ReverseStatus:
                    return ((instanceData as LinearEntity2d).ReverseStatus);

                default:
                    return (false);
            }
        } 
        #endregion

        #region Int32 Handlers
        // Applies to TagOn and TagOff only
        private static int GetInt32Delegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            // Unknown indices return 0, which cannot be told apart from a tag whose value is 0.
            switch ((PropertyIndex) propertyData)
            {
                case PropertyIndex.TagOn:
                    return ((instanceData as LinearEntity2d).TagOn);

                case PropertyIndex.TagOff:
                    return ((instanceData as LinearEntity2d).TagOff);

                default:
                    return (0);
            }
        }

        // Applies to TagOn and TagOff only
        private static void SetInt32Delegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, int value)
        {
            // Writes the value unchanged, with no range check; indices other than TagOn and TagOff
            // are ignored.
            switch ((PropertyIndex) propertyData)
            {
                case PropertyIndex.TagOn:
                    (instanceData as LinearEntity2d).TagOn = value;
                    break;

                case PropertyIndex.TagOff:
                    (instanceData as LinearEntity2d).TagOff = value;
                    break;
            }
        }
        #endregion

        #region Object and list delegates
        /// <summary>
        /// Interval-definition and rule holders are returned in either direction. For the interval
        /// and interval-pool relationships, only the Backward side has a holder, pointing at the
        /// base entity; the Forward side is a list served by GetObjectList. Unmatched cases return
        /// null.
        /// </summary>
        private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
        {
            IObjectHolder holder = null;
            switch (relation.RelationshipClass.Name)
            {
                case "LinearEntity2d__IntervalDefinition":
                    holder = (instance as LinearEntity2d).IntervalDefinitionHolder;
                    break;
                case "LinearEntity2d__IntervalDefinitionRule":
                    holder = (instance as LinearEntity2d).IntervalDefinitionRuleHolder;
                    break;
                case "LinearEntity2d__LinearEntity2d_Interval":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Backward)
                    {
                        holder = (instance as LinearEntity2d).BaselinearEntity2dHolder;
                    }
                    break;
                case "LinearEntity2d__LinearEntity2d_IntervalPool":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Backward)
                    {
                        holder = (instance as LinearEntity2d).PooledBaselinearEntity2dHolder;
                    }
                    break;
            }
            return holder;
        }

        /// <summary>
        /// Mirror of GetObjectHolder; unmatched names and directions are dropped, so both switches
        /// must list the same cases.
        /// </summary>
        private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            switch (relation.RelationshipClass.Name)
            {
                case "LinearEntity2d__IntervalDefinition":
                    (instance as LinearEntity2d).IntervalDefinitionHolder = holder;
                    break;
                case "LinearEntity2d__IntervalDefinitionRule":
                    (instance as LinearEntity2d).IntervalDefinitionRuleHolder = holder;
                    break;
                case "LinearEntity2d__LinearEntity2d_Interval":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Backward)
                    {
                        (instance as LinearEntity2d).BaselinearEntity2dHolder = holder;
                    }
                    break;
                case "LinearEntity2d__LinearEntity2d_IntervalPool":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Backward)
                    {
                        (instance as LinearEntity2d).PooledBaselinearEntity2dHolder = holder;
                    }
                    break;
            }
        }

        /// <summary>
        /// The Forward side of the interval and interval-pool relationships is list-valued. For
        /// example, a Backward interval request returns null here and is answered instead by
        /// GetObjectHolder.
        /// </summary>
        private static IList GetObjectList(object instance, DirectedRelationship relation)
        {
            IList list = null;
            switch (relation.RelationshipClass.Name)
            {
                case "LinearEntity2d__LinearEntity2d_Interval":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                        list = (instance as LinearEntity2d).LinearEntity2dIntervalsList;
                    }
                    break;
                case "LinearEntity2d__LinearEntity2d_IntervalPool":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                        list = (instance as LinearEntity2d).LinearEntity2dIntervalsPoolList;
                    }
                    break;
            }
            return list;
        }

        /// <summary>
        /// Stores the list only for the Forward side of the two interval relationships, matching
        /// GetObjectList.
        /// </summary>
        private static void SetObjectList(object instance, DirectedRelationship relation, IList list)
        {

            switch (relation.RelationshipClass.Name)
            {
                case "LinearEntity2d__LinearEntity2d_Interval":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                        (instance as LinearEntity2d).LinearEntity2dIntervalsList = list;
                    }
                    break;
                case "LinearEntity2d__LinearEntity2d_IntervalPool":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                        (instance as LinearEntity2d).LinearEntity2dIntervalsPoolList = list;
                    }
                    break;
            }
        } 
        #endregion

        #region ObjectModel
        private static ObjectSnapShot GetSnapShot(object obj)
        {
            // Captures the entity's current state; the dirty-checking machinery later calls
            // IsDifferent on this snapshot with the live entity.
            return new ECLinearEntity2dBinder.SnapShot(obj as LinearEntity2d);
        }

        // Transaction Touches.
        private static void ResetTransactionFlags(object obj)
        {
            (obj as LinearEntity2d).TouchCount = 0;
        }

        /// <summary>
        /// Copies only geometry: the target's proxy synchronizes from the source's proxy. If the
        /// target has no proxy, nothing is copied.
        /// </summary>
        private static void CopyContent(object targetObject, object sourceObject)
        {
            LinearEntity2d target = targetObject as LinearEntity2d;
            LinearEntity2d source = sourceObject as LinearEntity2d;
            LinearElementProxy geomProxy = source.LinearElementProxy;
            LinearElementProxy proxy = target.LinearElementProxy;
            if (proxy != null)
            {
                proxy.Synchronize(geomProxy);
            }
        }

        /// <summary>
        /// Disposal is delegated to the entity's own Dispose.
        /// </summary>
        private static void Dispose(object obj)
        {
            (obj as LinearEntity2d).Dispose();
        }

        #endregion

        #region ECPersistence
        private static void SetPersistentProxy(object obj, PersistenceBag bag)
        {
            // Restoring from a bag is handled entirely by ECLinearEntityBinder.SetPersistentProxy.
            ECLinearEntityBinder.SetPersistentProxy(obj, bag);
        }

        private static PersistenceBag GetProxyForPersistence(object obj)
        {
            // The bag records, alongside the linear-entity data, whether the entity is an
            // interval.
            return new LinearEntity2dPersistenceBag(obj as LinearEntity2d);
        }

        /// <summary>
        /// Extends the geometric-entity snapshot with the proxy's snapshot geometry and persistence
        /// flag, TouchCount, TouchForPersistenceOnlyCount and RequiresCivilHandler.
        /// </summary>
        internal class SnapShot : ECGeometricEntityBinder.SnapShot
        {
            #region Fields
            private LinearElement m_geometry;
            private int m_touchCount;
            private bool m_isPersistent;
            private int m_touchForPersistenceOnlyCount;
            /// <summary>
            /// Used only by IsDifferent; RestoreObjectFrom does not write it back.
            /// </summary>
            private bool m_requiresCivilHanlder;
            #endregion

            #region Constructors
            public SnapShot(LinearEntity2d ent)
                : base(ent)
            {
                // Requires the entity to have a LinearElementProxy, since both the geometry and
                // the persistence flag are read from it.
                m_geometry = ent.LinearElementProxy.GetForSnapshot();
                m_isPersistent = ent.LinearElementProxy.IsPersistent;
                m_touchCount = ent.TouchCount;
                m_touchForPersistenceOnlyCount = ent.TouchForPersistenceOnlyCount;
                m_requiresCivilHanlder = ent.RequiresCivilHandler;
            }
            #endregion

            public LinearElement Geometry
            {
                get { return m_geometry; }
            }

            /// <summary>
            /// Runs the base comparison first, then checks geometry according to the persistence
            /// flag captured in the snapshot, then TouchCount, then RequiresCivilHandler, stopping
            /// at the first difference. For example, if nothing else differs and the snapshot holds
            /// TouchCount 2 while the entity now has 3, the result is true.
            /// </summary>
            public override bool IsDifferent(object obj)
            {
                if (base.IsDifferent(obj))
                    return true;

                LinearEntity2d ent = (LinearEntity2d)obj;

                Bentley.RalmeNo.LinearGeometry.LinearElement baseGeometry;
                bool isDifferent = false;
                // When the snapshot was persistent, geometry is not compared at all; only the
                // proxy ceasing to be persistent counts as a change.
                if (m_isPersistent)
                {
                    if (!ent.LinearElementProxy.IsPersistent)
                        isDifferent = true;
                }
                else
                {
                    // For non-persistent geometry, a null BaseGeometry is treated as unchanged;
                    // otherwise the stored element is compared with it using Equals.
                    baseGeometry = ent.BaseGeometry;
                    if (null != baseGeometry)
                        if (!isDifferent) isDifferent = (!(m_geometry.Equals(baseGeometry)));
                }

                if (!isDifferent)
                    if (!isDifferent) isDifferent = !(m_touchCount == ent.TouchCount);
                if (!isDifferent) isDifferent = (!(m_requiresCivilHanlder == ent.RequiresCivilHandler));

                return isDifferent;
            }

            /// <summary>
            /// Presentation needs resynchronizing when the base says so or when
            /// TouchForPersistenceOnlyCount has moved. This counter plays no part in IsDifferent,
            /// so a bump to it alone triggers presentation sync without marking the object dirty.
            /// </summary>
            public override bool IsDifferentForPresentationSynchronization(object obj)
            {
                if (base.IsDifferentForPresentationSynchronization(obj))
                    return true;

                LinearEntity2d ent = (LinearEntity2d)obj;
                return !(m_touchForPersistenceOnlyCount == ent.TouchForPersistenceOnlyCount);
            }

            /// <summary>
            /// Writes the snapshot geometry and persistence flag back through the proxy and
            /// restores both touch counters; RequiresCivilHandler is left as it is.
            /// </summary>
            public override void RestoreObjectFrom(object obj)
            {
                base.RestoreObjectFrom(obj);

                LinearEntity2d ent = (LinearEntity2d)obj;
                ent.LinearElementProxy.RestoreFromSnapshot(m_geometry, m_isPersistent);
                ent.TouchCount = m_touchCount;
                ent.TouchForPersistenceOnlyCount = m_touchForPersistenceOnlyCount;
            }

        }

        /// <summary>
        /// Extended-data adapter: reading returns BaseGeometry, and writing calls AssignGeometry.
        /// Objects that are not LinearEntity2d read as null, and writes to them are ignored.
        /// </summary>
        private class LinearElementDataProxy : Bentley.RalmeNo.Objects.ObjectExtendedDataProvider<Bentley.RalmeNo.LinearGeometry.LinearElement>
        {
            protected override Bentley.RalmeNo.LinearGeometry.LinearElement _GetExtendedData(object obj)
            {
                var ent = obj as LinearEntity2d;
                if (null != ent) return ent.BaseGeometry;
                return null;
            }

            protected override void _SetExtendedData(object obj, Bentley.RalmeNo.LinearGeometry.LinearElement el)
            {
                var ent = obj as LinearEntity2d;
                if (null != ent) ent.AssignGeometry(el);
            }
        }

        /// <summary>
        /// Concrete subclass built by the class factory. It reports no application feature
        /// definition type, and calling ShallowCopy on it throws NotSupportedException.
        /// </summary>
        private sealed class UnknownSubstitute : LinearEntity2d
        {
            internal UnknownSubstitute()
                : base(false)
            {
            }

            public override Type ApplicationFeatureDefinitionType
            {
                get { return null; }
            }

            internal static UnknownSubstitute Create()
            {
                return new UnknownSubstitute();
            }

            public override LinearEntity2d ShallowCopy()
            {
                throw new NotSupportedException();
            }

            /// <summary>
            /// Both internal overrides have empty bodies and add no behaviour.
            /// </summary>
            internal override void DoNotInheritFromLinearEntity2dInAnOutsideAssembly()
            {
            }

            internal override void DoNotInheritFromLinearEntityInAnOutsideAssembly()
            {
            }
        }

        /// <summary>
        /// Adds an IsInterval flag to the linear-entity bag.
        /// </summary>
        public class LinearEntity2dPersistenceBag : ECLinearEntityBinder.LinearEntityPersistenceBag
        {
            public LinearEntity2dPersistenceBag(bool requiresCivilHandler, SyncId id, CustomPropertiesProxy customProperties, double date, LinearElementProxy proxy)
                : base(requiresCivilHandler, id, customProperties, date, proxy)
            {
            }

            internal LinearEntity2dPersistenceBag(LinearEntity2d ent)
                : base(ent)
            {
                // An entity counts as an interval when it has a BaseLinearEntity2d; bags built
                // with the public constructor leave the flag false.
                m_isInterval = (null != ent.BaseLinearEntity2d);
            }

            public bool IsInterval
            {
                get { return m_isInterval; }
            }

            private bool m_isInterval;
        }
        #endregion

        /// <summary>
        /// Numbering starts at 1, so TagOn = 1, TagOff = 2 and ReverseStatus = 3. These values
        /// travel as property data and are matched in every delegate switch above.
        /// </summary>
        private enum PropertyIndex
        {
            TagOn = 1,
            TagOff,
            ReverseStatus,
        }
    }
    #endregion
}
