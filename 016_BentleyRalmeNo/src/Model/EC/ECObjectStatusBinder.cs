/*
 * Defines the lightweight EC class "ObjectStatus" for ObjectStatus objects, derived from the
 * Entity binder class. The Class getter builds it on first access and caches it in a static field.
 * It registers seven properties whose typed get and set delegates switch on the PropertyIndex
 * stored as each property's data, then read or write the matching ObjectStatus member. Holder
 * delegates expose the single related category, but only for the Reverse direction of the
 * ObjectStatusCategory to ObjectStatus relationship. Everything is static, so callers only use
 * Class.
 */
using System;
using Bentley.ECObjects.Lightweight;
using Bentley.RalmeNo.Objects;
using static Bentley.RalmeNo.Model.EC.Constants;

namespace Bentley.RalmeNo.Model.EC
    {
    /// <summary>
    /// C# helper class for Bentley.RalmeNo.Model.ECBinders.ObjectStatus
    /// </summary>
    public sealed class ECObjectStatusBinder
        {
        #region Class Implementation

        /// <summary>
        /// ECObjects Lightweight Property Indexes
        /// </summary>
        private enum PropertyIndex : int
            {
            /// <summary>
            /// These values are passed as property data to each LightweightProperty and cast back
            /// in the delegates. The numbering has gaps (no 1 or 8), so each value only needs to
            /// stay unique, because the switch statements use them as case labels.
            /// </summary>
            ObjectName = 2,
            ShortDescription = 3,
            Description = 4,
            ApplicationID = 5,
            Severity = 6,
            LastModified = 7,
            ErrorID = 9,
            IsClearable = 10,
            };

        /// <summary>
        /// Null until the first Class get, and reused by every later call.
        /// </summary>
        private static  ModelLightweightClass              m_class;

        /// <summary>
        /// Passed to ModelLightweightClass.Create as the EC class name.
        /// </summary>
        private const string    CLASS_ObjectStatus  = @"ObjectStatus";

        /// <summary>
        /// Of these names, only those paired with a PropertyIndex in the Class getter become
        /// properties of the class.
        /// </summary>
        internal const string   PROP_ObjectStatus_ObjectName            = @"ObjectStatus_ObjectName";
        internal const string   PROP_ObjectStatus_ShortDescription      = @"ObjectStatus_ShortDescription";
        internal const string   PROP_ObjectStatus_Description           = @"ObjectStatus_Description";
        internal const string   PROP_ObjectStatus_ApplicationID         = @"ObjectStatus_ApplicationID";

        internal const string   PROP_ObjectStatus_Category              = @"ObjectStatus_Category";
        internal const string   PROP_ObjectStatus_LastModified          = @"ObjectStatus_LastModified";
        internal const string   PROP_ObjectStatus_ProfiledElement       = @"ObjectStatus_ProfiledElement";
        internal const string   PROP_ObjectStatus_MinPoint              = @"ObjectStatus_MinPoint";
        internal const string   PROP_ObjectStatus_MaxPoint              = @"ObjectStatus_MaxPoint";
        
        internal const string   PROP_ObjectStatus_ErrorID               = @"ObjectStatus_ErrorID";
        internal const string   PROP_ObjectStatus_IsClearable           = @"ObjectStatus_IsClearable";

        /// <summary>
        /// Constructor - not used as this class has only static methods.
        /// </summary>
        private ECObjectStatusBinder ()
            {
            // intentionally interface only
            }
        /// <summary>
        /// Binder class
        /// </summary>
        static public ModelLightweightClass         Class
            {
            get
            {
            // The first access creates the class, adds its properties and registers the holder
            // delegates. Later accesses skip this block and return the cached instance.
            if (m_class == null)
                {
                // create new class which inherits from base class structural traits
                m_class = ModelLightweightClass.Create<ObjectStatus>(CLASS_ObjectStatus, ECClassBinder<ECEntityBinder>.Class, ObjectStatus.Create);

                ECHelpers.SetClassIsGraphicAttribute (m_class);

                // A single string type serves all four string properties. GetStringDelegate and
                // SetStringDelegate tell the properties apart by the PropertyIndex each property
                // carries.
                LightweightStringType.ValueDelegate     getSpecStringDelegate  = new LightweightStringType.ValueDelegate (GetStringDelegate);
                LightweightStringType.SetDelegate       setSpecStringDelegate	= new LightweightStringType.SetDelegate (SetStringDelegate);
                LightweightStringType   specStringType  = new LightweightStringType (getSpecStringDelegate, setSpecStringDelegate);

                // The double type backs only LastModified.
                LightweightDoubleType.ValueDelegate     getSpecDoubleDelegate  = new LightweightDoubleType.ValueDelegate (GetDoubleDelegate);
                LightweightDoubleType.SetDelegate       setSpecDoubleDelegate	= new LightweightDoubleType.SetDelegate (SetDoubleDelegate);
                LightweightDoubleType   specDoubleType  = new LightweightDoubleType (getSpecDoubleDelegate, setSpecDoubleDelegate);

                // The Int32 type backs ErrorID, which ObjectStatus holds as UInt32, so the
                // delegates cast in both directions.
                LightweightInt32Type.ValueDelegate     getInt32Delegate  = new LightweightInt32Type.ValueDelegate (GetInt32Delegate);
                LightweightInt32Type.SetDelegate       setInt32Delegate	= new LightweightInt32Type.SetDelegate (SetInt32Delegate);
                LightweightInt32Type   int32Type  = new LightweightInt32Type (getInt32Delegate, setInt32Delegate);

                // The boolean type backs only IsClearable.
                LightweightBooleanType.ValueDelegate     getBooleanDelegate  = new LightweightBooleanType.ValueDelegate (GetBooleanDelegate);
                LightweightBooleanType.SetDelegate       setBooleanDelegate	= new LightweightBooleanType.SetDelegate (SetBooleanDelegate);
                LightweightBooleanType   boolType  = new LightweightBooleanType (getBooleanDelegate, setBooleanDelegate);

                LightweightProperty     prop;

                // LastModified
                prop = new LightweightProperty (PROP_ObjectStatus_LastModified, specDoubleType, PropertyIndex.LastModified);
                // The delegates pick a field by the PropertyIndex given here, not by the order of
                // these Add calls.
                m_class.Add (prop);

                // ObjectStatus_ObjectName
                prop = new LightweightProperty (PROP_ObjectStatus_ObjectName, specStringType, PropertyIndex.ObjectName);
                m_class.Add (prop);

                // ObjectStatus_Description
                prop = new LightweightProperty (PROP_ObjectStatus_Description, specStringType, PropertyIndex.Description);
                m_class.Add (prop);

                // ObjectStatus_ShortDescription
                prop = new LightweightProperty (PROP_ObjectStatus_ShortDescription, specStringType, PropertyIndex.ShortDescription);
                m_class.Add (prop);

                // ApplicationID
                prop = new LightweightProperty (PROP_ObjectStatus_ApplicationID, specStringType, PropertyIndex.ApplicationID);
                m_class.Add (prop);

                // ErrorID
                prop = new LightweightProperty (PROP_ObjectStatus_ErrorID, int32Type, PropertyIndex.ErrorID);
                // ErrorID is exposed as Int32 even though the model field is UInt32. See
                // GetInt32Delegate and SetInt32Delegate for how out-of-range values convert.
                m_class.Add (prop);

                // IsClearable
                prop = new LightweightProperty (PROP_ObjectStatus_IsClearable, boolType, PropertyIndex.IsClearable);
                m_class.Add (prop);

                // Register LightweightRelationship for this binder
                m_class.SetObjectHolderDelegates (new SetObjectHolderDelegate (SetObjectHolder), new GetObjectHolderDelegate (GetObjectHolder));
                }
            return m_class;
            }
            }
        #region LightweightStringType Delegates

        /// <summary>
        /// instanceData must be an ObjectStatus. Any other object makes the as cast null, and the
        /// member access then throws NullReferenceException. An index that is not one of the four
        /// string properties returns an empty string.
        /// </summary>
        private static string GetStringDelegate (object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal)
            {
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.ObjectName:
                    return (instanceData as ObjectStatus).ObjectName;
                case PropertyIndex.ShortDescription:
                    return (instanceData as ObjectStatus).ShortDescription;
                case PropertyIndex.Description:
                    return (instanceData as ObjectStatus).Description;
                case PropertyIndex.ApplicationID:
                    return (instanceData as ObjectStatus).ApplicationID;
                default:
                    break;
                    }
            return "";
            }

        /// <summary>
        /// Writes value to the field selected by the index. Any other index is ignored without
        /// error.
        /// </summary>
        private static void SetStringDelegate (object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal, string value)
            {
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.ObjectName:
                    (instanceData as ObjectStatus).ObjectName    = value;
                    break;
                case PropertyIndex.ShortDescription:
                    (instanceData as ObjectStatus).ShortDescription    = value;
                    break;
                case PropertyIndex.Description:
                    (instanceData as ObjectStatus).Description    = value;
                    break;
                case PropertyIndex.ApplicationID:
                    (instanceData as ObjectStatus).ApplicationID    = value;
                    break;
                default:
                    break;
                    }
            }
        #endregion LightweightStringType Delegates

        #region LightweightDoubleType Delegates

        /// <summary>
        /// Only LastModified is handled; any other index yields 0.0.
        /// </summary>
        private static double GetDoubleDelegate (object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal)
            {
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.LastModified:
                    return (instanceData as ObjectStatus).LastModified;
                default:
                    break;
                    }
            return 0.0;
            }

        /// <summary>
        /// The value is stored through SetLastModified rather than a property setter. Any other
        /// index is ignored.
        /// </summary>
        private static void SetDoubleDelegate (object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal, double value)
            {
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.LastModified:
                    (instanceData as ObjectStatus).SetLastModified (value);
                    break;
                default:
                    break;
                    }
            }
        #endregion LightweightDoubleType Delegates

        #region LightweightInt32Type Delegates

        /// <summary>
        /// In the default unchecked context the UInt32 value wraps when cast, so 4294967295 comes
        /// back as -1. That is the same value returned for an unhandled index.
        /// </summary>
        private static System.Int32 GetInt32Delegate (object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal)
            {
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.ErrorID:
                    return (System.Int32)(instanceData as ObjectStatus).ErrorID;
                default:
                    break;
                    }
            return -1;
            }

        /// <summary>
        /// The reverse cast also wraps, so -1 is stored as 4294967295 and a get followed by a set
        /// keeps the same bits.
        /// </summary>
        private static void SetInt32Delegate (object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal, System.Int32 value)
            {
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.ErrorID:
                    (instanceData as ObjectStatus).ErrorID  = (UInt32)value;
                    break;
                default:
                    break;
                    }
            }
        #endregion LightweightInt32Type Delegates

        #region LightweightBooleanType Delegates

        /// <summary>
        /// Only IsClearable is handled; any other index returns false.
        /// </summary>
        private static bool GetBooleanDelegate (object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal)
            {
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.IsClearable:
                    return (instanceData as ObjectStatus).IsClearable;
                default:
                    break;
                    }
            return false;
            }

        /// <summary>
        /// Any index other than IsClearable leaves the instance unchanged.
        /// </summary>
        private static void SetBooleanDelegate (object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal, bool value)
            {
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.IsClearable:
                    (instanceData as ObjectStatus).IsClearable = value;
                    break;
                default:
                    break;
                    }
            }
        #endregion LightweightBooleanType Delegates

        /// <summary>
        /// Returns Object Holder from this binder for use in Relationship.
        /// </summary>
        /// <param name="instance">The instance owning this relationship holder</param>
        /// <param name="relation">The Relationship being retrieved from this binder</param>
        private static IObjectHolder GetObjectHolder (object instance, Bentley.ECObjects.Schema.DirectedRelationship relation)
            {
            IObjectHolder holder = null;
            // Only the Reverse direction of the category relationship, leading from a status to
            // its category, returns CategoryHolder. Any other relationship or direction gets null.
            if ((relation.RelationshipClass.Name == REL_ObjectStatusCategory__ObjectStatus) && (relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Reverse))
                return (instance as ObjectStatus).CategoryHolder;

            return holder;
            }

        /// <summary>
        /// Sets Object on this binder for use in Relationship.
        /// </summary>
        /// <param name="instance">The instance owning this relationship holder</param>
        /// <param name="relation">The Relationship being set on this binder</param>
        /// <param name="holder">The Holder to be set</param>
        private static void SetObjectHolder (object instance, Bentley.ECObjects.Schema.DirectedRelationship relation, IObjectHolder holder)
            {
            // Applies to the same relationship and direction that GetObjectHolder handles. For any
            // other relationship the holder is dropped without error.
            if ((relation.RelationshipClass.Name == REL_ObjectStatusCategory__ObjectStatus) && (relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Reverse))
                (instance as ObjectStatus).CategoryHolder = holder;
            }

        #endregion Class Implementation
        }
    }
