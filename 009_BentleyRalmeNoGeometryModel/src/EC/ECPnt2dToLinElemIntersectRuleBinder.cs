/*
 * Builds, once and on demand, the lightweight EC class named "Pnt2dToLinElemIntersectRule", which
 * derives from the two-constraints rule class and creates instances through
 * Pnt2dToLinElemIntersectRule.Create. It registers six properties: a point, a boolean, an option,
 * an int and two strings. Each property carries a PropertyIndex as its propertyData, and each
 * typed get or set delegate casts that value back and switches on it to reach the matching member
 * of the rule. The two string properties hold GeometryTag values, converted to text with ToString
 * and back with GeometryTag.FromString, and IsStringNull reports a missing tag.
 */
using System;
using System.Linq;
using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// Has only static members, and the shared class definition lives in m_class.
    /// </summary>
    public class ECPnt2dToLinElemIntersectRuleBinder
    {
        #region Construction
        /// <summary>
        /// NearPoint is 1 and the rest follow implicitly, so AllowExtension is 2, NearPointOption
        /// 3, IntersectionProductSign 4, ReferenceTag1 5 and ReferenceTag2 6. The delegates depend
        /// on these values being the ones passed as propertyData.
        /// </summary>
        private enum PropertyIndex
        {
            NearPoint              = 1,
            AllowExtension,
            NearPointOption,
            IntersectionProductSign,
            ReferenceTag1,
            ReferenceTag2,
        }
        #endregion

        #region ECPnt2dToLinElemIntersectRule
        /// <summary>
        /// Null until the first read of Class, after which it is the single cached class
        /// definition.
        /// </summary>
        private static ModelLightweightClass m_class;

        // Class name
        private const string CLASS_Pnt2dToLinElemIntersectRule = "Pnt2dToLinElemIntersectRule";

        // Property names
        private const string PROP_Pnt2dToLinElemIntersectRule_AllowExtension          = "AllowExtension";
        /// <summary>
        /// The EC property name is "IntersectionNearPointOption", while the enum entry it pairs
        /// with is NearPointOption.
        /// </summary>
        private const string PROP_Pnt2dToLinElemIntersectRule_IntersectionNearPointOption    = "IntersectionNearPointOption";
        /// <summary>
        /// The EC property name is "NearPoint", bound to the NearPoint index and the point type.
        /// </summary>
        private const string PROP_Pnt2dToLinElemIntersectRule_IntersectionNearPoint   = "NearPoint";
        /// <summary>
        /// This is an Int32 property, not a boolean.
        /// </summary>
        private const string PROP_Pnt2dToLinElemIntersectRule_IntersectionProductSign = "IntersectionProductSign";
        /// <summary>
        /// These two reference-tag names are registered on this intersect-rule class and bound to
        /// ReferenceTag1 and ReferenceTag2.
        /// </summary>
        private const string PROP_Pnt2dToLinElemPositionRule_ReferenceTag1     = "ReferenceTag1";
        private const string PROP_Pnt2dToLinElemPositionRule_ReferenceTag2     = "ReferenceTag2";
        

        /// <summary>
        /// Get this instance of the class binder for the Pnt2dToLinElemIntersectRule class
        /// </summary>
        public static ModelLightweightClass Class
        {
            // The first call creates the class, builds one lightweight type per value kind and
            // adds the six properties. Later calls return the cached class.
            get
            {
                // Lazy instantiation
                if (null == m_class)
                {
                    // Construct the class and set its base class
                    m_class = ModelLightweightClass.Create<Pnt2dToLinElemIntersectRule>(CLASS_Pnt2dToLinElemIntersectRule, ECBaseTwoConstraintsRuleBinder.Class, () => Pnt2dToLinElemIntersectRule.Create());

                    // Set up the delegates for the primitive (boolean, option, point and int) properties
                    LightweightBooleanType.ValueDelegate theBooleanGetDelegate   = GetBooleanDelegate;
                    // The boolean type pairs GetBooleanDelegate with SetBooleanDelegate. Only
                    // AllowExtension uses it.
                    LightweightBooleanType.SetDelegate   theBooleanSetDelegate   = SetBooleanDelegate;
                    LightweightBooleanType               booleanLWType   = new LightweightBooleanType (theBooleanGetDelegate, theBooleanSetDelegate);

                    LightweightOptionType.ValueDelegate theOptionGetDelegate         = GetOptionDelegate;
                    LightweightOptionType.SetDelegate   theOptionSetDelegate         = SetOptionDelegate;
                    // The option type exchanges OptionEntryHandle values and serves
                    // NearPointOption.
                    LightweightOptionType                optionLWType                = new LightweightOptionType (theOptionGetDelegate, theOptionSetDelegate);

                    LightweightDPoint3dType.ValueDelegate theDPoint3dGetDelegate = GetDPoint3dDelegate;
                    LightweightDPoint3dType.SetDelegate   theDPoint3dSetDelegate = SetDPoint3dDelegate;
                    // The point type reads and writes DPoint3d values and serves NearPoint.
                    LightweightDPoint3dType               dpoint3dLWType         = new LightweightDPoint3dType (theDPoint3dGetDelegate, theDPoint3dSetDelegate);

                    LightweightInt32Type.ValueDelegate    theIntGetDelegate   = GetIntDelegate;
                    LightweightInt32Type.SetDelegate      theIntSetDelegate   = SetIntDelegate;
                    // The Int32 type serves IntersectionProductSign.
                    LightweightInt32Type                  intLWType   = new LightweightInt32Type (theIntGetDelegate, theIntSetDelegate);

                    // Set up the delegates for the non-primitive types
                    LightweightStringType.ValueDelegate   stringGetDelegate = GetStringDelegate;
                    LightweightStringType.SetDelegate     stringSetDelegate = SetStringDelegate;
                    // A single string type is shared by both reference tags, so the delegates tell
                    // them apart only by PropertyIndex.
                    LightweightStringType                 stringType      = new LightweightStringType (stringGetDelegate, stringSetDelegate);
                    // Lets the EC layer ask whether a tag is null, separately from asking for its
                    // text.
                    stringType.IsNullDelegate = IsStringNull;

                    // Define the properties
                    LightweightProperty prop = new LightweightProperty(PROP_Pnt2dToLinElemIntersectRule_IntersectionNearPoint, dpoint3dLWType, PropertyIndex.NearPoint);
                    // Each Add registers a property under its EC name, with the type that reads
                    // and writes it and the PropertyIndex that is later given back as
                    // propertyData.
                    m_class.Add (prop);

                    prop = new LightweightProperty(PROP_Pnt2dToLinElemIntersectRule_AllowExtension, booleanLWType, PropertyIndex.AllowExtension);
                    m_class.Add (prop);

                    prop = new LightweightProperty (PROP_Pnt2dToLinElemIntersectRule_IntersectionNearPointOption, optionLWType, PropertyIndex.NearPointOption);
                    m_class.Add (prop);

                    prop = new LightweightProperty (PROP_Pnt2dToLinElemIntersectRule_IntersectionProductSign, intLWType, PropertyIndex.IntersectionProductSign);
                    // IntersectionProductSign goes through the int delegates, not the boolean
                    // ones.
                    m_class.Add (prop);

                    prop = new LightweightProperty (PROP_Pnt2dToLinElemPositionRule_ReferenceTag1, stringType, PropertyIndex.ReferenceTag1);
                    m_class.Add (prop);

                    // ReferenceTag2 shares stringType with ReferenceTag1, and the index passed
                    // here is what separates them.
                    prop = new LightweightProperty (PROP_Pnt2dToLinElemPositionRule_ReferenceTag2, stringType, PropertyIndex.ReferenceTag2);
                    m_class.Add (prop);
                }
                return m_class;
            }
        }

        #region Primitive type value delegates
        /// <summary>
        /// Delegate to get the boolean value of a given property
        /// </summary>
        private static bool GetBooleanDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            // Any index other than AllowExtension reads as false.
            bool retVal = false;

            // The cast relies on every property having been created with a PropertyIndex value as
            // its propertyData.
            switch((PropertyIndex)propertyData)
            {
                // Note that sign is not a boolean, but rather an int.
                case PropertyIndex.AllowExtension:
                    retVal = (instanceData as Pnt2dToLinElemIntersectRule).AllowExtension;
                    break;
            }

            return retVal;
        }

        /// <summary>
        /// Delegate to set the boolean value of a given property
        /// </summary>
        private static void SetBooleanDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, bool value)
        {
            // A value for any index other than AllowExtension is ignored.
            switch((PropertyIndex)propertyData)
            {
                // Note that sign is not a boolean, but rather an int.
                case PropertyIndex.AllowExtension:
                    (instanceData as Pnt2dToLinElemIntersectRule).AllowExtension = value;
                    break;
            }
        }

        /// <summary>
        /// Delegate to get the string value of a given property.  Returns the Option Entry Handle
        /// </summary>
        private static void GetOptionDelegate(out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            // The out parameter has to be assigned on every path, which is why the default branch
            // sets it to null.
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.NearPointOption:
                    {
                        // Reads the rule's option entry and hands back only its handle.
                        OptionEntry<Pnt2dToLinElemIntersectRule.IntersectionNearPointOption> optionEntry = (instanceData as Pnt2dToLinElemIntersectRule).NearPointOption;
                        optionEntryHandle = optionEntry.OptionEntryHandle;
                        break;
                    }
                default:
                    // Any index other than NearPointOption yields a null handle.
                    optionEntryHandle = null;
                    break;
            }
        }

        /// <summary>
        /// Delegate to set the string value of a given property from the Option Entry Handle
        /// </summary>
        private static void SetOptionDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, OptionEntryHandle value)
        {
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.NearPointOption:
                    (instanceData as Pnt2dToLinElemIntersectRule).NearPointOption = new OptionEntry<Pnt2dToLinElemIntersectRule.IntersectionNearPointOption>(value);
                    break;
            }
        }

        /// <summary>
        /// Delegate to get the UOR/DPoint3d value of a given property 
        /// </summary>
        private static void GetDPoint3dDelegate(out DPoint3d point, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            // Starts from the origin, so an index other than NearPoint reads as (0, 0, 0).
            point = new DPoint3d (0, 0, 0);

            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.NearPoint:
                    DPoint3d pnt = (instanceData as Pnt2dToLinElemIntersectRule).NearPoint;
                    // Builds a new DPoint3d from the X, Y and Z of the stored near point.
                    point = new DPoint3d(pnt.X,pnt.Y,pnt.Z);
                    break;
            }
        }

        /// <summary>
        /// Delegate to set the UOR/DPoint3d value of a given property 
        /// </summary>
        private static void SetDPoint3dDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, ref DPoint3d value)
        {
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.NearPoint:
                    // Builds a new point from the incoming X, Y and Z before storing it as
                    // NearPoint.
                    DPoint3d pnt3d = new DPoint3d (value.X, value.Y, value.Z);
                    (instanceData as Pnt2dToLinElemIntersectRule).NearPoint = pnt3d;
                    break;
            }
        }

        /// <summary>
        /// Delegate to get the Int32 value of a given property
        /// </summary>
        private static int GetIntDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.IntersectionProductSign:
                    // Returns the stored sign as is. No range is checked here.
                    return ((instanceData as Pnt2dToLinElemIntersectRule).IntersectionProductSign);
            }
            // Any index other than IntersectionProductSign reads as 0.
            return 0;
        }

        /// <summary>
        /// Delegate to set the Int32 value of a given property
        /// </summary>
        private static void SetIntDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, int value)
        {
            switch ((PropertyIndex)propertyData)
            {
                // Stores any int value. Other indexes are ignored.
                case PropertyIndex.IntersectionProductSign:
                   (instanceData as Pnt2dToLinElemIntersectRule).IntersectionProductSign = value;
                break;
            }
        }
        #endregion

        #region Delegates for non-primitive types
        /// <summary>
        /// Delegate to determine whether a LWP string is null.
        /// </summary>
        private static LWIsNullReturnValue IsStringNull (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propertyValue)
        {
            // Reports yes only when the matching tag is null. Every other case, including indexes
            // that are not strings, reports no.
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.ReferenceTag1 :
                    if( null == (instanceData as Pnt2dToLinElemIntersectRule).ReferenceTag1)
                        return LWIsNullReturnValue.yes;
                    break;

                case PropertyIndex.ReferenceTag2:
                    if (null == (instanceData as Pnt2dToLinElemIntersectRule).ReferenceTag2)
                        return LWIsNullReturnValue.yes;
                    break;
            }
            // Reached when the tag exists or the index is not one of the two tags.
            return LWIsNullReturnValue.no;
        }
        
        /// <summary>
        /// Delegate to get the string value of a given property 
        /// </summary>
        private static string GetStringDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {   
            // If the instance is not a Pnt2dToLinElemIntersectRule, the cast gives null and the
            // method returns null.
            Pnt2dToLinElemIntersectRule theVal = instanceData as Pnt2dToLinElemIntersectRule;
            if (theVal != null)
            {
                switch ((PropertyIndex)propertyData)
                {
                    case PropertyIndex.ReferenceTag1:
                        // A null tag gives null, which agrees with IsStringNull reporting yes for
                        // it.
                        if (theVal.ReferenceTag1 != null)
                            return theVal.ReferenceTag1.ToString ();
                        break;

                    case PropertyIndex.ReferenceTag2:
                        if (theVal.ReferenceTag2 != null)
                            return theVal.ReferenceTag2.ToString ();
                        break;
                }
            }
            // The shared fallback for a non-rule instance, a null tag or an unhandled index.
            return null;
        }

        /// <summary>
        /// Delegate to set the string value of a given property from an ASCII value
        /// </summary>
        private static void SetStringDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, string value)
        {
            Pnt2dToLinElemIntersectRule theVal = instanceData as Pnt2dToLinElemIntersectRule;
            // A null or empty value leaves the existing tag unchanged. For example, setting "" on
            // ReferenceTag1 keeps whatever tag was there before.
            if (null != theVal && !string.IsNullOrEmpty (value))
            {
                switch ((PropertyIndex)propertyData)
                {
                    case PropertyIndex.ReferenceTag1:
                        // Parses the text back into a GeometryTag, the reverse of the ToString
                        // call in GetStringDelegate.
                        theVal.ReferenceTag1 = GeometryTag.FromString (value);
                        break;

                    case PropertyIndex.ReferenceTag2:
                        // ReferenceTag2 is parsed the same way as ReferenceTag1.
                        theVal.ReferenceTag2 = GeometryTag.FromString (value);
                        break;
                }
            }
        }
        #endregion

        #endregion
    }
}
