using System;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Instance;

using Bentley.GeometryNET;

using Bentley.TerrainModelNET;

using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.GeometryModel.SightVisibility;
using Bentley.RalmeNo.TerrainModel;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    /// <summary>
    /// Class defining a ECSightVisibilitySectionNamedEntityBinder class for streaming SightVisibilitySectionNamedEntity objects within Cif models.
    /// </summary>
    public class ECSightVisibilitySectionNamedEntityBinder
        {
        #region Fields

        /// <summary>
        /// Built once by the Class getter and shared by every instance; the check-then-assign in
        /// that getter has no lock, so concurrent first access could build it twice.
        /// </summary>
        private static ModelLightweightClass m_class;

        #region Names
        private const string CLASS_SightVisibilitySectionNamedEntity = "SightVisibilitySectionNamedEntity";

        private const string PROP_XmlFragment = "XmlFragment";
        private const string PROP_SurfaceName = "SurfaceName";
        private const string PROP_DesignSurfaceName = "DesignSurfaceName";
        private const string PROP_HorizontalName = "HorizontalName";
        private const string PROP_EyePositionHorizontalName = "EyePositionHorizontalName";
        private const string PROP_ObjectPositionHorizontalName = "ObjectPositionHorizontalName";
        private const string PROP_SightLineDisplayFlag = "SightLineDisplayFlag";

        /// <summary>
        /// Values are the property data handed to the delegates, so each must stay unique.
        /// HorizontalName through ObjectPositionHorizontalName have name constants here but are
        /// never added to the class, so only XmlFragment and SightLineDisplayFlag are read or
        /// written.
        /// </summary>
        private enum PropertyIndex
            {
            XmlFragment = 0,
            HorizontalName = 1,
            SurfaceName = 2,
            DesignSurfaceName = 3,
            EyePositionHorizontalName = 4,
            ObjectPositionHorizontalName = 5,
            SightLineDisplayFlag = 6
            }
        #endregion

        #endregion


        #region Construction

        /// <summary>
        ///  Default constructor.
        /// </summary>
        private ECSightVisibilitySectionNamedEntityBinder()
            {
            }

        #endregion

        #region Public

        /// <summary>
        /// Get the ECClass object for ECSightVisibilitySectionNamedEntity and related ECProperty objects.
        /// </summary>
        public static ModelLightweightClass Class
            {
            get
                {
                if (m_class == null)
                    {
                    // The base class is ECFeaturizedEntityBinder.Class, so this class inherits its
                    // properties; the factory delegate is what the model uses to create new
                    // instances when reading.
                    m_class = ModelLightweightClass.Create<SightVisibilitySectionNamedEntity>(CLASS_SightVisibilitySectionNamedEntity, ECFeaturizedEntityBinder.Class, SightVisibilitySectionNamedEntity.Create);

                    // Mark this as being a graphic class
                    ECHelpers.SetClassIsGraphicAttribute(m_class);

                    // Set delegates for object snapshots used to detect modifications. 
                    m_class.SetDirtyCheckingDelegates(GetSnapShot, CopyContent, Dispose);

                    // Set delegates for getting and setting related instances.
                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);

                    #region Link
                    // Registered with property data 0 rather than a PropertyIndex value, so the
                    // Int32 delegates go by the property name instead of casting the property
                    // data.
                    LightweightInt32Type sightLineDisplayFlagType = new LightweightInt32Type(GetInt32Delegate, SetInt32Delegate);
                    m_class.Add(new LightweightProperty(PROP_SightLineDisplayFlag, sightLineDisplayFlagType, 0));

                    // The string delegates cast property data to PropertyIndex, so the XmlFragment
                    // property must be registered with PropertyIndex.XmlFragment.
                    LightweightStringType xmlFragmentType = new LightweightStringType(GetStringDelegate, SetStringDelegate);
                    m_class.Add(new LightweightProperty(PROP_XmlFragment, xmlFragmentType, PropertyIndex.XmlFragment));
                    #endregion // Link
                    }

                return m_class;
                }
            }

        #region Delegate Support

        #region ObjectHolder delegates

        /// <summary>
        /// Delegate ECObjectHolderSetter support function.
        /// </summary>
        /// <param name="instance">instance of a class that defines relationships.
        /// </param>
        /// <param name="relation">Relationship that is being set.
        /// </param>
        /// <param name="holder">ECObjectHolder needed to access the instance. Methods on the holder can be used to do that, or to persist the data in the holder to the ECDataBase.
        /// </param>
        private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
            {
            // Assumes the instance is a SightVisibilitySectionNamedEntity; any other type leaves
            // ent null and a matched case would throw.
            SightVisibilitySectionNamedEntity ent = instance as SightVisibilitySectionNamedEntity;
            switch (relation.RelationshipClass.Name)
                {
                // Relationship names must match the schema exactly, including the spelling
                // "SurfacerReference"; an unmatched name is silently ignored. The direction of the
                // relationship is not checked here.
                case "SightVisibilitySectionNamedEntity__SurfacerReference":
                    ent.SurfaceHolder = holder;
                    break;

                case "SightVisibilitySectionNamedEntity__DesignSurfaceReference":
                    ent.DesignSurfaceHolder = holder;
                    break;

                case "SightVisibilitySectionNamedEntity__CenterlineReferenceLinearEntity2dInPlan":
                    ent.CenterlineLinearEntityHolder = holder;
                    break;

                case "SightVisibilitySectionNamedEntity__EyePositionReferenceLinearEntity2dInPlan":
                    ent.EyePositionLinearEntityHolder = holder;
                    break;

                case "SightVisibilitySectionNamedEntity__ObjectPositionReferenceLinearEntity2dInPlan":
                    ent.ObjectPositionLinearEntityHolder = holder;
                    break;

                case "SightVisibilitySectionNamedEntity__GeometricSpace":
                    ent.ThreeDspaceHolder = holder;
                    break;

                default:
                    break;
                }
            }

        /// <summary>
        /// Delegate ECObjectHolderGetter support function.
        /// </summary>
        /// <param name="instance">instance of a class that defines relationships.
        /// </param>
        /// <param name="relation">Relationship that is needed.
        /// </param>
        /// <returns>An IObjectHolder object for the given instance and relationship.
        /// </returns>
        private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
            {
            SightVisibilitySectionNamedEntity ent = instance as SightVisibilitySectionNamedEntity;
            // Stays null, so an unknown relationship name returns null rather than throwing.
            IObjectHolder holder = null;
            switch (relation.RelationshipClass.Name)
                {
                // Must list the same names as SetObjectHolder so that a holder that was set can be
                // read back.
                case "SightVisibilitySectionNamedEntity__SurfacerReference":
                    return ent.SurfaceHolder;

                case "SightVisibilitySectionNamedEntity__DesignSurfaceReference":
                    return ent.DesignSurfaceHolder;

                case "SightVisibilitySectionNamedEntity__CenterlineReferenceLinearEntity2dInPlan":
                    return ent.CenterlineLinearEntityHolder;

                case "SightVisibilitySectionNamedEntity__EyePositionReferenceLinearEntity2dInPlan":
                    return ent.EyePositionLinearEntityHolder;

                case "SightVisibilitySectionNamedEntity__ObjectPositionReferenceLinearEntity2dInPlan":
                    return ent.ObjectPositionLinearEntityHolder;

                case "SightVisibilitySectionNamedEntity__GeometricSpace":
                    return ent.ThreeDspaceHolder;

                default:
                    break;
                }
            return holder;
            }
        #endregion
        #region StandardType delegates
        #region Int32
        /// <summary>
        /// Delegate ValueGetter support function for retrieving the SightLineDisplayFlag value of a SightVisibilitySectionNamedEntity object.
        /// </summary>
        /// <param name="instanceData">instance data requested.
        /// </param>
        /// <param name="propertyData">propertyData requested.
        /// </param>
        /// <param name="arrayIndex">Index into the ECArray the property represents.
        /// </param>
        /// <param name="propVal">propVal requested.
        /// </param>
        /// <returns>Int32 value
        /// </returns>
        private static int GetInt32Delegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
            {
            SightVisibilitySectionNamedEntity ent = instanceData as SightVisibilitySectionNamedEntity;
            // Matched by name because this property was registered with 0 as its property data;
            // any other Int32 property reads as 0.
            if (propVal.Property.Name == PROP_SightLineDisplayFlag)
                {
                // The flag enum is stored as its underlying int; values round-trip through the
                // cast in the setter unchanged, even ones that match no enum member.
                return (int)ent.SightLineDisplayFlag;
                }
            return 0;
            }

        /// <summary>
        /// Delegate ValueSetter support function for setting the SightLineDisplayFlag value of a SightVisibilitySectionNamedEntity object.
        /// </summary>
        /// <param name="instanceData">instance data requested.
        /// </param>
        /// <param name="propertyData">propertyData requested.
        /// </param>
        /// <param name="arrayIndex">Index into the ECArray the property represents.
        /// </param>
        /// <param name="propVal">propVal requested.
        /// </param>
        /// <param name="value">value to set.
        /// </param>
        private static void SetInt32Delegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, int value)
            {
            SightVisibilitySectionNamedEntity ent = instanceData as SightVisibilitySectionNamedEntity;
            if (propVal.Property.Name == PROP_SightLineDisplayFlag)
                {
                ent.SightLineDisplayFlag = (SightVisibilitySectionNamedEntity.SightLineDisplayFlags)value;
                }
            }
        #endregion

        #region StringDelegates

        /// <summary>
        /// Delegate ValueGetter support function for retrieving string value for XmlFragment property of SightVisibilitySectionNamedEntity object.
        /// </summary>
        /// <param name="instanceData">instance data requested.
        /// </param>
        /// <param name="propertyData">propertyData requested.
        /// </param>
        /// <param name="arrayIndex">Index into the ECArray the property represents.
        /// </param>
        /// <param name="propVal">propVal requested.
        /// </param>
        /// <returns>String value
        /// </returns>
        private static string GetStringDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
            {
            SightVisibilitySectionNamedEntity ent = instanceData as SightVisibilitySectionNamedEntity;

            // The getter tolerates a null or mismatched instance and returns an empty string; the
            // setter below has no such check.
            if (ent == null)
                {
                return string.Empty;
                }

            // Throws an InvalidCastException if a property is registered with property data that
            // is not a PropertyIndex, such as the 0 used for SightLineDisplayFlag.
            if ((PropertyIndex)propertyData == PropertyIndex.XmlFragment)
                {
                return ent.XmlFragment;
                }

            return string.Empty;
            }

        /// <summary>
        /// Delegate ValueSetter support function for setting the string value for XmlFragment property of SightVisibilitySectionNamedEntity object.
        /// </summary>
        /// <param name="instanceData">instance data requested.
        /// </param>
        /// <param name="propertyData">propertyData requested.
        /// </param>
        /// <param name="arrayIndex">Index into the ECArray the property represents.
        /// </param>
        /// <param name="propVal">propVal requested.
        /// </param>
        /// <param name="value">value to set.
        /// </param>
        private static void SetStringDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, string value)
            {
            SightVisibilitySectionNamedEntity ent = instanceData as SightVisibilitySectionNamedEntity;

            if ((PropertyIndex)propertyData == PropertyIndex.XmlFragment)
                {
                ent.XmlFragment = value;
                }
            }
        #endregion
        #endregion
        #endregion
        #endregion

        #region Support
        /// <summary>
        /// Get an object snapshot for seeing if the object changed.
        /// </summary>
        /// <param name="obj">SightVisibilitySectionNamedEntity to snapshot.
        /// </param>
        /// <returns>ObjectSnapShot instance.
        /// </returns>
        private static ObjectSnapShot GetSnapShot(object obj)
            {
            // Captures only TouchCount; property values are not copied, so restoring brings back
            // the count and nothing else.
            return new SnapShot((SightVisibilitySectionNamedEntity)obj);
            }

        /// <summary>
        /// Copy one SightVisibilitySectionNamedEntity into another.
        /// </summary>
        /// <param name="targetObject">Object to copy to.
        /// </param>
        /// <param name="sourceObject">Object to copy from.
        /// </param>
        private static void CopyContent(object targetObject, object sourceObject)
            {
            }

        /// <summary>
        /// Clean up function to dispose of an SightVisibilitySectionNamedEntity.
        /// </summary>
        /// <param name="obj">Object to dispose.
        /// </param>
        private static void Dispose(object obj)
            {
            }

        #endregion
        #region SnapShot

        /// <summary>
        /// Dirty-checking snapshot: the object is different exactly when its TouchCount has changed
        /// since the snapshot was taken.
        /// </summary>
        private class SnapShot : ObjectSnapShot
            {
            #region Fields
            private int m_touchCount;
            #endregion

            #region Construction

            public SnapShot(SightVisibilitySectionNamedEntity ent)
                {
                m_touchCount = ent.TouchCount;
                }

            #endregion

            #region Public members

            #region Cif.Model.ObjectSnapShot members

            /// <summary>
            /// See ObjectSnapShot documentation for more information.
            /// </summary>
            public override bool IsDifferent(object obj)
                {
                SightVisibilitySectionNamedEntity ent = (SightVisibilitySectionNamedEntity)obj;
                return m_touchCount != ent.TouchCount;
                }

            /// <summary>
            /// See ObjectSnapShot documentation for more information.
            /// </summary>
            public override void RestoreObjectFrom(object obj)
                {
                SightVisibilitySectionNamedEntity ent = (SightVisibilitySectionNamedEntity)obj;
                // Undo resets only the counter; restoring field values relies on the entity's own
                // TouchCount handling.
                ent.TouchCount = m_touchCount;
                }
            #endregion

            #endregion

            }

        #endregion
        }
    }
