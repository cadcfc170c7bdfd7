/*
 * Describes the Corridor ECClass to the lightweight EC layer so that Corridor objects can be
 * built, read and written as EC instances. The Class getter builds the class once, deriving it
 * from the geometric component binder's class. It registers dirty-checking delegates, five
 * properties read through typed get/set delegates, and delegates that map relationship class names
 * to the Corridor's holder fields and to its DTM link list. Each property carries a PropertyIndex
 * value, and the shared delegates switch on it to reach the matching Corridor member. Change
 * detection rests on the Corridor's TouchCount, which the nested SnapShot captures.
 */
using System.Collections;
using System.Collections.Generic;
using Bentley.ECObjects;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.DgnPlatform;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.RalmeNo.CadSystem.Interfaces;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Model.Editing.Elements;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Geometry.Services;
using Bentley.RalmeNo.Geometry.Triangulation;
using Bentley.RalmeNo.Geometry.Kernel;
using Bentley.RalmeNo.Geometry.Kernel.EC;
using Bentley.GeometryNET;
using Bentley.RalmeNo.GeometryModel;
using Bentley.RalmeNo.GeometryModel.EC;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner.EC
{
	/// <summary>
	/// This class is used by RalmeNo code to create a lightweight class to provide runtime metadata for
	/// ECCorridorBinder, which is used to construct and read instances of the ECSchema class as they 
	/// are stored in DgnElements.
	/// </summary>
	public class ECCorridorBinder
	{
        /// <summary>
        /// Built lazily by Class and kept afterwards; a null value means the class has not been
        /// built yet.
        /// </summary>
        private static ModelLightweightClass m_class = null;

        /// <summary>
        /// These are the names under which the class and its properties are registered;
        /// LowestTemplateProfile is backed by the Corridor member TemplateLowestProfile, not by a
        /// member of the same name.
        /// </summary>
        private const string CLASS_Corridor = "Corridor";
        private const string PROP_XmlFragment = "XmlFragment";
        private const string PROP_SubType = "CorridorSubType";
        private const string PROP_MaximumLeftOffset = "MaximumLeftOffset";
        private const string PROP_MaximumRightOffset = "MaximumRightOffset";
        private const string PROP_MaximumTemplateHeight = "MaximumTemplateHeight";
        private const string PROP_LowestTemplateProfile = "LowestTemplateProfile";

        /// <summary>
        /// The private constructor leaves the binder usable only through its static members.
        /// </summary>
        private ECCorridorBinder() { }


        /// <summary>
        /// Captures the Corridor's TouchCount so the framework can later ask the SnapShot whether
        /// the object changed; obj is cast directly, so a non-Corridor throws InvalidCastException.
        /// </summary>
        static ObjectSnapShot GetSnapShot(object obj)
        {
            Corridor ent = (Corridor)obj;

            return new SnapShot(ent.TouchCount);
        }

        static void CopyContent(object targetObject, object sourceObject)
        {
        }

        static void Dispose(object obj)
        {

        }


    /// <summary>
    /// Builds the lightweight class on first access and returns the cached instance on every later
    /// call.
    /// </summary>
    public static ModelLightweightClass Class
    {
        get
        {
            if (m_class == null)
            {
                #region Lightweight Class Construction
                // The class derives from the geometric component binder's class and creates new
                // instances through Corridor.Create.
                m_class = ModelLightweightClass.Create(
                    CLASS_Corridor,
                    ECClassBinder<Bentley.RalmeNo.GeometryModel.EC.ECGeometricComponentBinder>.Class,
                    delegate { return Corridor.Create(); }
                    );

                ECHelpers.SetClassIsGraphicAttribute(m_class);
                // Registers the snapshot, synchronize and dispose delegates used for dirty
                // checking; SnapShot decides change by comparing TouchCount values.
                m_class.SetDirtyCheckingDelegates(
                    new GetSnapshotDelegate(GetSnapShot),
                    new SynchronizeInstanceDelegate(CopyContent),
                    new DisposeDelegate(Dispose));


                // XmlFragment is exposed as a string property through GetStringDelegate and
                // SetStringDelegate.
                LightweightStringType xmlFragmentType =
                    new LightweightStringType(GetStringDelegate, SetStringDelegate);
                m_class.Add(new LightweightProperty(PROP_XmlFragment, xmlFragmentType, PropertyIndex.XmlFragment));

                // One double type serves four properties, and the PropertyIndex passed as property
                // data tells the delegates which member to use; for example, reading
                // MaximumRightOffset passes PropertyIndex.MaximumRightOffset and returns
                // corridor.MaximumRightOffset.
                LightweightDoubleType doubleType =
                   new LightweightDoubleType(GetDoubleDelegate, SetDoubleDelegate);
                m_class.Add(new LightweightProperty(PROP_MaximumLeftOffset, doubleType, PropertyIndex.MaximumLeftOffset));
                m_class.Add(new LightweightProperty(PROP_MaximumRightOffset, doubleType, PropertyIndex.MaximumRightOffset));
                m_class.Add(new LightweightProperty(PROP_MaximumTemplateHeight, doubleType, PropertyIndex.MaximumTemplateHeight));
                m_class.Add(new LightweightProperty(PROP_LowestTemplateProfile, doubleType, PropertyIndex.LowestTemplateProfile));

                // The subtype is exposed as an Int32 and converted to and from the
                // Corridor.CorridorSubType enum in the int delegates.
                LightweightInt32Type intType = 
                    new LightweightInt32Type(GetInt32Delegate, SetInt32Delegate);
                m_class.Add(new LightweightProperty(PROP_SubType, intType, PropertyIndex.CorridorSubType));

                // Single related objects are reached through GetObjectHolder and SetObjectHolder,
                // keyed by relationship class name.
                m_class.SetObjectHolderDelegates(
                    SetObjectHolder,
                    GetObjectHolder) ;

                // The DTMEntityByElementsRule__Corridor relationship is bound to a list rather
                // than a single holder.
                m_class.SetObjectListDelegates(
                    SetObjectListHolder,
                    GetObjectListHolder);

                #endregion
            }

            return m_class;
        }
    }

        /// <summary>
        /// Returns the Corridor's holder for a relationship, or null when the instance is not a
        /// Corridor or the name is none of the six handled here.
        /// </summary>
        static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
        {
            Corridor element = instance as Corridor;
            if (element != null)
            {
                switch(relation.RelationshipClass.Name)
                {
                    // The named entity set holder is returned only when traversing backward; a
                    // forward traversal breaks out and ends in null.
                    case "NamedEntitySetReferencing__NamedEntityReferenced":
                        if(relation.RelatedDirection == RelatedInstanceDirection.Backward)
                            return element.CorridorSetHolder;
                        break;
                    case "Corridor__BaseCorridorRule":
                        return element.CorridorRuleHolder;
                    case "Corridor__Boundary":
                        return element.BoundaryHolder;
                    case "Corridor__ExpandedBoundary":
                        return element.ExpandedBoundaryHolder;
                    case "Corridor__ComplexPolygon_Clipping":
                        return element.ClippingPolygonHolder;
                    case "Corridor__MeshSurface__Boolean":
                        return element.BooleanSurfaceEntityHolder;
                    default:
                        break;
                }
            }
            return null;
        }

        /// <summary>
        /// Mirrors GetObjectHolder by storing the holder in the matching Corridor field;
        /// non-Corridor instances, unknown names and a forward NamedEntitySetReferencing traversal
        /// change nothing.
        /// </summary>
        static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            Corridor element = instance as Corridor;
            if (element != null)
            {
                switch(relation.RelationshipClass.Name)
                {
                    case "NamedEntitySetReferencing__NamedEntityReferenced":
                        if (relation.RelatedDirection == RelatedInstanceDirection.Backward)
                            element.CorridorSetHolder = holder;
                        break;
                    case "Corridor__BaseCorridorRule":
                        element.CorridorRuleHolder = holder;
                        break;
                    case "Corridor__Boundary":
                        element.BoundaryHolder = holder;
                        break;
                    case "Corridor__ExpandedBoundary":
                        element.ExpandedBoundaryHolder = holder;
                        break;
                    case "Corridor__ComplexPolygon_Clipping":
                        element.ClippingPolygonHolder = holder;
                        break;
                    case "Corridor__MeshSurface__Boolean":
                        element.BooleanSurfaceEntityHolder = holder;
                        break;
                    default:
                        break;
                }
            }
        }

        /// <summary>
        /// Returns DTMPropertiesLink only for a backward DTMEntityByElementsRule__Corridor
        /// traversal and null otherwise; the instance is cast directly once name and direction
        /// match.
        /// </summary>
        static IList GetObjectListHolder(object instance, DirectedRelationship relation)
        {
            if (relation.RelationshipClass.Name == "DTMEntityByElementsRule__Corridor" &&
                relation.RelatedDirection == RelatedInstanceDirection.Backward)
            {
                Corridor element = (Corridor)instance;
                return element.DTMPropertiesLink;
            }
            return null;
        }

        static void SetObjectListHolder(object instance, DirectedRelationship relation, IList holder)
        {
            // Replaces DTMPropertiesLink whenever the relationship name matches; the direction is
            // not tested here.
            if (relation.RelationshipClass.Name == "DTMEntityByElementsRule__Corridor")

            { 
                Corridor element = (Corridor)instance;
                element.DTMPropertiesLink = holder;
            }
        }

        /// <summary>
        /// Returns the Corridor double selected by the PropertyIndex in propertyData; an index with
        /// no case, such as XmlFragment, yields 0.0, and arrayIndex and propVal are not read.
        /// </summary>
        private static double GetDoubleDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.MaximumLeftOffset:
                    return ((Corridor)instanceData).MaximumLeftOffset;
                case PropertyIndex.MaximumRightOffset:
                    return ((Corridor)instanceData).MaximumRightOffset;
                case PropertyIndex.MaximumTemplateHeight:
                    return ((Corridor)instanceData).MaximumTemplateHeight;
                case PropertyIndex.LowestTemplateProfile:
                    return ((Corridor)instanceData).TemplateLowestProfile;
                default:
                    break;
            }

            return 0.0;
        }

        /// <summary>
        /// Writes value into the Corridor member selected by propertyData; indices without a case
        /// leave the Corridor unchanged.
        /// </summary>
        private static void SetDoubleDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, double value)
        {
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.MaximumLeftOffset:
                    ((Corridor)instanceData).MaximumLeftOffset = value;
                    break;
                case PropertyIndex.MaximumRightOffset:
                    ((Corridor)instanceData).MaximumRightOffset = value;
                    break;
                case PropertyIndex.MaximumTemplateHeight:
                    ((Corridor)instanceData).MaximumTemplateHeight = value;
                    break;
                case PropertyIndex.LowestTemplateProfile:
                    ((Corridor)instanceData).TemplateLowestProfile = value;
                    break;
            }

            return;
        }

        private static string GetStringDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            // Any index other than XmlFragment reads as an empty string.
            if((PropertyIndex)propertyData == PropertyIndex.XmlFragment)
                return ((Corridor)instanceData).XmlFragment;
            return string.Empty;
        }

        private static void SetStringDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, string value)
        {
            // Other indices are ignored, so only XmlFragment can be written through this delegate.
            if ((PropertyIndex)propertyData == PropertyIndex.XmlFragment)
                ((Corridor)instanceData).XmlFragment = value;
            return;
        }

        /// <summary>
        /// Returns CoridorSubType as its underlying int; for example, an enum member with value 2
        /// reads as 2, and any other index returns 0.
        /// </summary>
        private static int GetInt32Delegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            var corridor = instanceData as Corridor;
            int returnValue = 0;
            switch((PropertyIndex)propertyData)
            {
                case PropertyIndex.CorridorSubType:
                    returnValue = (int)corridor.CoridorSubType;
                    break;
            }

            return returnValue;
        }

        /// <summary>
        /// Casts value back to Corridor.CorridorSubType; C# accepts that cast for any int,
        /// including values with no named member.
        /// </summary>
        private static void SetInt32Delegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, int value)
        {
            var corridor = instanceData as Corridor;
            switch((PropertyIndex)propertyData)
            {
                case PropertyIndex.CorridorSubType:
                    corridor.CoridorSubType = (Corridor.CorridorSubType)value;
                    break;
            }

            return;
        }

        /// <summary>
        /// Each LightweightProperty carries one of these values as property data, and the delegates
        /// switch on it, so a new property needs a member here, a registration in Class and a case
        /// in its delegates.
        /// </summary>
        private enum PropertyIndex
        {
            XmlFragment,
            CorridorSubType,
            MaximumLeftOffset,
            MaximumRightOffset,
            MaximumTemplateHeight,
            LowestTemplateProfile,
        }

        /// <summary>
        /// Dirty-check snapshot that holds only the TouchCount seen at capture time.
        /// </summary>
        private class SnapShot : ObjectSnapShot
        {
            private int m_touchCount;


            public SnapShot(int touchCount)
            {
                m_touchCount = touchCount;
            }

            /// <summary>
            /// Reports a change when the current TouchCount differs from the captured one; for
            /// example, captured 4 and current 5 returns true.
            /// </summary>
            public override bool IsDifferent(object obj)
            {
                Corridor ent = (Corridor)obj;
                if (m_touchCount != ent.TouchCount)
                    return true;

                return false;
            }

            /// <summary>
            /// Writes the captured TouchCount back onto the Corridor; no other state is restored.
            /// </summary>
            public override void RestoreObjectFrom(object obj)
            {
                Corridor ent = (Corridor)obj;

                ent.TouchCount = m_touchCount;
            }
        }

    }
}
