using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Data;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using System;
using System.Collections;

namespace Bentley.RalmeNo.GeometryModel.Rail.EC
{
    /// <summary>
    /// Binds the CantEntity class to its EC lightweight class.
    /// </summary>
    public class ECCantEntityBinder
    {
        public static ModelLightweightClass Class
        {
            get
            {
                // The class is built lazily on first access; this check has no lock.
                if (m_class == null)
                {
                    // Based on the featurized entity class, so inherited properties come from that
                    // binder.
                    m_class = ModelLightweightClass.Create<CantEntity>(CLASS_CantEntity, ECClassBinder<Bentley.RalmeNo.Model.EC.ECFeaturizedEntityBinder>.Class, CantEntity.Create);
                    ECHelpers.SetClassIsGraphicAttribute(m_class);
                    // Undo/redo change detection uses the touch count snapshot below; content copy
                    // and dispose do nothing.
                    m_class.SetDirtyCheckingDelegates(GetSnapShot, CopyContent, Dispose);

                    LightweightDoubleType doubleType = new LightweightDoubleType(GetDoubleDelegate, SetDoubleDelegate);

                    m_class.Add(new LightweightProperty(PROP_CantEntity_AppliedConstant, doubleType, PropertyIndex.AppliedConstant));
                    m_class.Add(new LightweightProperty(PROP_CantEntity_EquilibriumConstant, doubleType, PropertyIndex.EquilibriumConstant));
                    m_class.Add(new LightweightProperty(PROP_CantEntity_CenterToCenter, doubleType, PropertyIndex.CenterToCenter));
                    m_class.Add(new LightweightProperty(PROP_CantEntity_VirtualLength, doubleType, PropertyIndex.VirtualLength));
                    m_class.Add(new LightweightProperty(PROP_CantEntity_OnLinear, doubleType, PropertyIndex.OnLinear));

                    LightweightInt32Type.ValueDelegate valDele = new LightweightInt32Type.ValueDelegate(GetIntDelegate);
                    LightweightInt32Type.SetDelegate setDele = new LightweightInt32Type.SetDelegate(SetIntDelegate);
                    LightweightInt32Type intType = new LightweightInt32Type(valDele, setDele);

                    m_class.Add(new LightweightProperty(PROP_CantEntity_DesignSpeedIndex, intType, PropertyIndex.DesignSpeedIndex));

                    LightweightOptionType optionType = new LightweightOptionType(GetOptionDelegate, SetOptionDelegate);

                    m_class.Add(new LightweightProperty(PROP_CantEntity_RotateAbout, optionType, PropertyIndex.RotateAbout));
                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                    m_class.SetObjectListDelegates(SetObjectList, GetObjectList);
                }

                return m_class;
            }
        }

        private ECCantEntityBinder()
        {
        }

        /// <summary>
        /// The properties that can be accessed via .Net.
        /// </summary>
        enum PropertyIndex
        {
            AppliedConstant,
            EquilibriumConstant,
            CenterToCenter,
            RotateAbout,
            VirtualLength,
            OnLinear,
            DesignSpeedIndex
        };

        // EC class
        private const string CLASS_CantEntity = "CantEntity";

        // Props
        private const String PROP_CantEntity_CenterToCenter = "CantEntity_CenterToCenter";
        private const String PROP_CantEntity_AppliedConstant = "CantEntity_AppliedConstant";
        private const String PROP_CantEntity_EquilibriumConstant = "CantEntity_EquilibriumConstant";
        private const String PROP_CantEntity_RotateAbout = "CantEntity_RotateAbout";
        private const String PROP_CantEntity_VirtualLength = "CantEntity_VirtualLength";
        private const String PROP_CantEntity_OnLinear = "CantEntity_OnLinear";
        private const String PROP_CantEntity_DesignSpeedIndex = "CantEntity_DesignSpeedIndex";


        static ModelLightweightClass m_class = null;

        /// <summary>
        /// A delegate for getting values from double lightweight property.
        /// </summary>
        static double GetDoubleDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.AppliedConstant:
                    return (instanceData as CantEntity).AppliedConstant;
                case PropertyIndex.EquilibriumConstant:
                    return (instanceData as CantEntity).EquilibriumConstant;
                case PropertyIndex.CenterToCenter:
                    return (instanceData as CantEntity).CenterToCenter;
                case PropertyIndex.VirtualLength:
                    return (instanceData as CantEntity).VirtualLength;
                case PropertyIndex.OnLinear:
                    return (instanceData as CantEntity).OnLinear;
                default:
                    // Any index not handled here reads as 0.0.
                    return 0.0;
            }
        }

        /// <summary>
        /// A delegate for setting values to double lightweight property.
        /// </summary>
        static void SetDoubleDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, double value)
        {
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.AppliedConstant:
                    (instanceData as CantEntity).AppliedConstant = value;
                    break;
                case PropertyIndex.EquilibriumConstant:
                    (instanceData as CantEntity).EquilibriumConstant = value;
                    break;
                case PropertyIndex.CenterToCenter:
                    (instanceData as CantEntity).CenterToCenter = value;
                    break;
                case PropertyIndex.VirtualLength:
                    (instanceData as CantEntity).VirtualLength = value;
                    break;
                case PropertyIndex.OnLinear:
                    (instanceData as CantEntity).OnLinear = value;
                    break;
            }
        }

        /// <summary>
        /// A delegate for getting values from int lightweight property.
        /// </summary>
        static int GetIntDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.DesignSpeedIndex:
                    return (instanceData as CantEntity).DesignSpeedIndex;
                default:
                    return 0;
            }

        }

        /// <summary>
        /// A delegate for setting values to int lightweight property.
        /// </summary>
        static void SetIntDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, int value)
        {
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.DesignSpeedIndex:
                    (instanceData as CantEntity).DesignSpeedIndex = value;
                    break;
            }
        }

        /// <summary>
        /// A delegate for getting values from Option lightweight property.
        /// </summary>
        static void GetOptionDelegate(out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue)
        {
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.RotateAbout:
                    // Returns the handle of the existing entry without copying it.
                    var entry = (instanceData as CantEntity).RotateAboutEntry;
                    optionEntryHandle = entry.OptionEntryHandle;
                    break;
                default:
                    optionEntryHandle = null;
                    break;
            }
        }

        /// <summary>
        /// A delegate for setting values to Option lightweight property.
        /// </summary>
        static void SetOptionDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue, OptionEntryHandle value)
        {
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.RotateAbout:
                    {
                        (instanceData as CantEntity).RotateAboutEntry = new OptionEntry<CantCalculator.RotateAbout>(value);
                    }
                    break;
                default:
                    break;
            }

        }

        /// <summary>
        /// A delegate for getting the object holder associated with a directed relationship on this class.
        /// </summary>
        static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
        {
            if (instance is CantEntity)
            {
                CantEntity cant = instance as CantEntity;
                switch (relation.RelationshipClass.Name)
                {
                    // Relationship names must match the EC schema exactly; unknown names return
                    // null.
                    case "CantEntity__LinElemToLinElemStartEndDistanceRule_Partial":
                        return cant.PartialHorizontalRuleHolder;
                    case "CantEntity__ExistingLeftRail":
                        return cant.ExistingLeftRailHolder;
                    case "CantEntity__ExistingRightRail":
                        return cant.ExistingRightRailHolder;
                    default:
                        break;
                }
            }
            return null;
        }

        /// <summary>
        /// A delegate for setting the object holder associated with a directed object relationship on this class.
        /// </summary>
        static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            if (instance is CantEntity)
            {
                // Get the CLR object from the class' bound data.
                CantEntity cant = instance as CantEntity;

                switch (relation.RelationshipClass.Name)
                {
                    case "CantEntity__LinElemToLinElemStartEndDistanceRule_Partial":
                        cant.PartialHorizontalRuleHolder = holder;
                        break;
                    case "CantEntity__ExistingLeftRail":
                        cant.ExistingLeftRailHolder = holder;
                        break;
                    case "CantEntity__ExistingRightRail":
                        cant.ExistingRightRailHolder = holder;
                        break;
                    default:
                        break;
                }
            }
        }

        /// <summary>
        /// A delegate for getting the object list associated with a directed relationship on this class.
        /// </summary>
        static IList GetObjectList(object instance, DirectedRelationship relation)
        {
            IList list = null;
            if (instance is CantEntity)
            {
                // Get the CLR object from the class' bound data.
                CantEntity cant = instance as CantEntity;
                // Only the forward direction binds the station point list; the reverse gives null.
                if (relation.RelationshipClass.Name == "CantEntity__CantStationPoint" && relation.RelatedDirection == RelatedInstanceDirection.Forward)
                {
                    // Note that we can simply return our internal list, because it is of the expected type IList.
                    list = cant.CantStationPointList;
                }
            }
            return list;
        }

        /// <summary>
        /// A delegate for setting the object list associated with a directed relationship on this class.
        /// </summary>
        static void SetObjectList(object instance, DirectedRelationship relation, System.Collections.IList list)
        {
            if (instance is CantEntity)
            {
                // Get the CLR object from the class' bound data.
                CantEntity cant = instance as CantEntity;
                if (relation.RelationshipClass.Name == "CantEntity__CantStationPoint" && relation.RelatedDirection == RelatedInstanceDirection.Forward)
                {
                    // Bind the list provided to our internal list.
                    cant.CantStationPointList = list;
                }
            }
        }

        #region Entity dirty checking delegates to handle Undo/Redo.

        /// <summary>
        /// A delegate for getting the snapshot of a CantEntity.
        /// </summary>
        static ObjectSnapShot GetSnapShot(object obj)
        {
            return new SnapShot((CantEntity)obj);
        }

        /// <summary>
        /// A delegate for synchronizing a CantEntity to another instance of CantEntity.
        /// There is no content to copy.
        /// </summary>
        static void CopyContent(object targetObject, object sourceObject)
        {
        }

        /// <summary>
        /// A delegate for disposing CantEntity's internal resources. 
        /// </summary>
        static void Dispose(object obj)
        {
        }
        #endregion

        /// <summary>
        /// Class for handling state of a cant entity for undo/redo
        /// </summary>
        private class SnapShot : ObjectSnapShot
        {
            private int m_touchCount;

            public SnapShot(CantEntity ent)
            {
                m_touchCount = ent.TouchCount;
            }

            public override bool IsDifferent(object obj)
            {
                CantEntity cantEntity = (CantEntity)obj;
                return !(m_touchCount == cantEntity.TouchCount);
            }

            public override void RestoreObjectFrom(object obj)
            {
                CantEntity cantEntity = (CantEntity)obj;

                // Restoring sets the count back, so the touch count is the only state restored
                // here.
                cantEntity.TouchCount = m_touchCount;
            }
        }

    }
}
