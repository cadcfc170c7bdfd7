/*
 * Registers the abstract SectionSpace type as an EC lightweight class under the two-D space class
 * and links it to live SectionSpace objects through delegates. One boolean property,
 * IsReferenceReversed, reads and writes the object directly. The object holder delegates map four
 * relationship class names to the SectionSpace's holder properties. The dirty-checking delegates
 * let the framework take a snapshot of TouchCount and later compare it or restore it. All of these
 * are attached once, before the cached class is first returned.
 */
using System;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Lightweight;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    public class ECSectionSpaceBinder
        {
        private const String CLASS_SectionSpace = "SectionSpace";

        #region Class Dynamic Binding

        private static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
            {
            get
                {
                // Everything in this block runs only on the first read; later reads skip it and
                // return the same configured class.
                if (null == m_class)
                    {
                    m_class = ModelLightweightClass.CreateAbstract<SectionSpace> (CLASS_SectionSpace,
                        ECTwoDSpaceBinder.Class);

                    const String PROP_GeometricEntity_IsReferenceReversed = "IsReferenceReversed";

                    var f1 = new LightweightBooleanType (GetBoolDelegate, SetBoolDelegate);
                    var p = new LightweightProperty (PROP_GeometricEntity_IsReferenceReversed, f1, PropertyIndex.IsReferenceReversed);
                    m_class.Add(p);

                    // GetSnapShot records the state used for dirty checking. CopyContent and
                    // Dispose have empty bodies, so they change nothing.
                    m_class.SetDirtyCheckingDelegates (GetSnapShot, CopyContent, Dispose);

                    m_class.SetObjectHolderDelegates (SetObjectHolder, GetObjectHolder);
                    }
                return m_class;
                }
            }
        #endregion

        private enum PropertyIndex
            {
            /// <summary>
            /// Starts at 1. The property stores this value as its property data, and the bool
            /// delegates compare against it.
            /// </summary>
            IsReferenceReversed = 1
            };

        private static void SetBoolDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, bool value)
            {
            if ((int) propertyData == (int) PropertyIndex.IsReferenceReversed)
                (instanceData as SectionSpace).IsReferenceReversed = value;
            }

        private static bool GetBoolDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
            {
            // Any other property index reads as false, and writes to it are ignored.
            return (int) propertyData == (int) PropertyIndex.IsReferenceReversed
                ? (instanceData as SectionSpace).IsReferenceReversed
                : false;
            }

        /// <summary>
        /// Records only TouchCount, so dirty checking sees a change exactly when TouchCount differs
        /// from the value taken at snapshot time. Edits that leave TouchCount alone are not
        /// detected. For example, a snapshot taken at 3 against an object now at 4 makes
        /// IsDifferent return true.
        /// </summary>
        private class SnapShot : ObjectSnapShot
            {
            private int m_touchCount;

            public SnapShot (SectionSpace ent)
                {
                m_touchCount = ent.TouchCount;
                }

            public override bool IsDifferent (object obj)
                {
                SectionSpace ent = (SectionSpace) obj;
                return m_touchCount != ent.TouchCount;
                }

            /// <summary>
            /// Writes the saved count back, so IsDifferent on the same object then returns false.
            /// </summary>
            public override void RestoreObjectFrom (object obj)
                {
                ((SectionSpace) obj).TouchCount = m_touchCount;
                }
            }

        #region Object Binding

        /// <summary>
        /// Unknown relationship names give null. The names here must match the ones in
        /// SetObjectHolder exactly, or a holder set there could not be read back.
        /// </summary>
        private static IObjectHolder GetObjectHolder (object instance, DirectedRelationship relation)
            {
            IObjectHolder val = null;
            switch (relation.RelationshipClass.Name)
                {
                case "SectionSpace__LinearEntity2dInPlan_IsDefinedBy":
                    return (instance as SectionSpace).LinearEntityHolder;
                case "SectionSpace__LinearEntity2dInSectionNameSet":
                    return (instance as SectionSpace).LinearEntity2dNameSetHolder;
                case "SectionSpace__ProfileEntity2dInSectionNameSet":
                    return (instance as SectionSpace).ProfileEntityNameSetHolder;
                case "SectionSpace__ProfileByDTMOffsetRule_DefaultDTM":
                    return (instance as SectionSpace).DtmRuleHolder;
                default:
                    return val;
                }
            }

        /// <summary>
        /// Each matching name sets one holder and returns; an unknown name leaves every holder
        /// unchanged.
        /// </summary>
        private static void SetObjectHolder (object instance, DirectedRelationship relation, IObjectHolder holder)
            {
            String name = relation.RelationshipClass.Name;
            if ((name == "SectionSpace__LinearEntity2dInPlan_IsDefinedBy"))
                {
                (instance as SectionSpace).LinearEntityHolder = holder;
                return;
                }
            if ((name == "SectionSpace__LinearEntity2dInSectionNameSet"))
                {
                (instance as SectionSpace).LinearEntity2dNameSetHolder = holder;
                return;
                }
            if ((name == "SectionSpace__ProfileEntity2dInSectionNameSet"))
                {
                (instance as SectionSpace).ProfileEntityNameSetHolder = holder;
                return;
                }
            if ((name == "SectionSpace__ProfileByDTMOffsetRule_DefaultDTM"))
                (instance as SectionSpace).DtmRuleHolder = holder;
            }
        #endregion

        private static void CopyContent (object targetObject, object sourceObject)
            {
            }

        private static void Dispose (object obj)
            {
            }

        #region Dirty Checking
        /// <summary>
        /// obj must be a SectionSpace, because the cast throws otherwise.
        /// </summary>
        private static ObjectSnapShot GetSnapShot(object obj)
            {
            return new SnapShot ((SectionSpace) obj);
            }
        #endregion Dirty Checking
        
        }
    }
