/*
 * Exposes CurveWidening objects as a lightweight EC class named CurveWidening, derived from the
 * class that ECBaseCorridorElementBinder builds. The Class getter builds this class once, on first
 * access, registers nine properties on it and caches it in a static field, so every later access
 * returns the same instance. Each property is tagged with a PropertyIndex value. Typed get and set
 * delegates cast the instance to CurveWidening and switch on that tag to read or write the
 * matching member. A pair of object holder delegates links a CurveWidening to its corridor rule
 * through one named relationship.
 */
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;

using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner.EC
   {
   public class ECCurveWideningBinder
      {
      /// <summary>
      /// Cached class built by the Class getter; it is null until the first access.
      /// </summary>
      private static ModelLightweightClass m_class;
      /// <summary>
      /// The type has only static members, and the private constructor keeps it from being
      /// instantiated.
      /// </summary>
      private ECCurveWideningBinder () { }
      /// <summary>
      /// These tags are passed as the third argument of each LightweightProperty, and the delegates
      /// cast propertyData back to this type. Because the delegates switch on the member names, the
      /// order here need not match the order in which properties are added.
      /// </summary>
      private enum PropertyIndex
         {
         Enabled,
         Description,
         PointName,
         TransitionOnTangent,
         UseSpiralLengthForTransition,
         Overlap,
         Priority,
         WideningTableFileName,
         ChangedToDisabled
         }

      /// <summary>
      /// Schema names for the class and its properties; each PROP_ name must stay paired with the
      /// PropertyIndex tag it is registered with.
      /// </summary>
      private const string  CLASS_CurveWidening                    = "CurveWidening";
      private const string  PROP_CurveWidening_Enabled             = "CurveWidening_Enabled";
      private const string  PROP_CurveWidening_Description         = "CurveWidening_Description";
      private const string  PROP_CurveWidening_PointName           = "CurveWidening_PointName";
      private const string  PROP_CurveWidening_TransitionOnTangent = "CurveWidening_TransitionOnTangent";
      private const string  PROP_CurveWidening_UseSpiralLengthForTransition = "CurveWidening_UseSpiralLengthForTransition";
      private const string  PROP_CurveWidening_Overlap              = "CurveWidening_Overlap";
      private const string  PROP_CurveWidening_Priority             = "CurveWidening_Priority";
      private const string  PROP_CurveWidening_WideningTableFileName = "CurveWidening_WideningTableFileName";
      private const string  PROP_CurveWidening_ChangedToDisabled    = "CurveWidening_ChangedToDisabled";

      public static ModelLightweightClass Class
         {
         get
            {
            if (null == m_class)
               {
               // Passes the class from ECBaseCorridorElementBinder as the base, so that binder's
               // Class getter runs first, and passes CurveWidening.Create as the factory.
               m_class = ModelLightweightClass.Create<CurveWidening> (CLASS_CurveWidening, ECBaseCorridorElementBinder.Class, CurveWidening.Create);

               // One type object is made per value kind and bound to the static get and set
               // delegates below; all properties of a kind share it.
               LightweightStringType  StringType  = new LightweightStringType (GetStringDelegate,  SetStringDelegate);
               LightweightDoubleType  DoubleType  = new LightweightDoubleType (GetDoubleDelegate,  SetDoubleDelegate);
               LightweightBooleanType BooleanType = new LightweightBooleanType (GetBooleanDelegate, SetBooleanDelegate);
               LightweightOptionType  OptionType  = new LightweightOptionType (GetOptionDelegate,  SetOptionDelegate);
               LightweightInt32Type   Int32Type   = new LightweightInt32Type (GetInt32Delegate,   SetInt32Delegate);

               m_class.Add (new LightweightProperty (PROP_CurveWidening_Enabled,               BooleanType, PropertyIndex.Enabled));
               m_class.Add (new LightweightProperty (PROP_CurveWidening_ChangedToDisabled,     BooleanType, PropertyIndex.ChangedToDisabled));
               // Description alone is marked through ECHelpers.SetPropertyIgnoreInSnapShot before
               // it is added.
               IECProperty  DescriptionProp  = new LightweightProperty (PROP_CurveWidening_Description,                   StringType,  PropertyIndex.Description);
               ECHelpers.SetPropertyIgnoreInSnapShot (DescriptionProp);
               m_class.Add (DescriptionProp);
               m_class.Add (new LightweightProperty (PROP_CurveWidening_PointName,             StringType,  PropertyIndex.PointName));
               m_class.Add (new LightweightProperty (PROP_CurveWidening_TransitionOnTangent,   DoubleType,  PropertyIndex.TransitionOnTangent));
               m_class.Add (new LightweightProperty (PROP_CurveWidening_UseSpiralLengthForTransition,   BooleanType,  PropertyIndex.UseSpiralLengthForTransition));
               m_class.Add (new LightweightProperty (PROP_CurveWidening_Overlap,               OptionType,   PropertyIndex.Overlap));
               m_class.Add (new LightweightProperty (PROP_CurveWidening_WideningTableFileName, StringType,   PropertyIndex.WideningTableFileName));
               // Priority is added last, although its tag sits before WideningTableFileName in the
               // enum; the tag, not this order, selects the delegate case.
               m_class.Add (new LightweightProperty (PROP_CurveWidening_Priority,              Int32Type,    PropertyIndex.Priority));

               // Registers the holder delegates that attach the corridor rule relationship to an
               // instance.
               m_class.SetObjectHolderDelegates (SetObjectHolder, GetObjectHolder);
               }

            return m_class;
            }
         }

      /// <summary>
      /// Serves Description, PointName and WideningTableFileName, and any other tag yields an empty
      /// string. The instance is cast with as, so an object that is not a CurveWidening gives null
      /// and the member access throws NullReferenceException.
      /// </summary>
      private static string GetStringDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
         {
         switch ((PropertyIndex) propertyData)
            {
            case PropertyIndex.Description         : return (instanceData as CurveWidening).Description;
            case PropertyIndex.PointName           : return (instanceData as CurveWidening).PointName;
            case PropertyIndex.WideningTableFileName : return (instanceData as CurveWidening).WideningTableFileName;
            }

         return "";
         }

      /// <summary>
      /// Writes the same three string members; other tags are ignored.
      /// </summary>
      private static void SetStringDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, string value)
         {
            switch ((PropertyIndex) propertyData)
            {
            case PropertyIndex.Description         : (instanceData as CurveWidening).Description = value; break;
            case PropertyIndex.PointName           : (instanceData as CurveWidening).PointName = value; break;
            case PropertyIndex.WideningTableFileName : (instanceData as CurveWidening).WideningTableFileName = value; break;
            }
         }

      /// <summary>
      /// TransitionOnTangent is the only double property; any other tag returns 0.0.
      /// </summary>
      private static double GetDoubleDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
         {
         if (PropertyIndex.TransitionOnTangent == (PropertyIndex) propertyData)
            {
            return (instanceData as CurveWidening).TransitionOnTangent;
            }

         return 0.0;
         }

      /// <summary>
      /// Writes TransitionOnTangent only; other tags are ignored.
      /// </summary>
      private static void SetDoubleDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, double value)
         {
         if (PropertyIndex.TransitionOnTangent == (PropertyIndex) propertyData)
            {
            (instanceData as CurveWidening).TransitionOnTangent = value;
            }
         }

      /// <summary>
      /// Enabled, UseSpiralLengthForTransition and ChangedToDisabled share this getter, and unknown
      /// tags read as false.
      /// </summary>
      private static bool GetBooleanDelegate  (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
         {
         switch ((PropertyIndex) propertyData)
            {
            case PropertyIndex.Enabled                        : return (instanceData as CurveWidening).Enabled;
            case PropertyIndex.UseSpiralLengthForTransition   : return (instanceData as CurveWidening).UseSpiralLengthForTransition;
            case PropertyIndex.ChangedToDisabled              : return (instanceData as CurveWidening).ChangedToDisabled;
            }

         return false;
         }

      /// <summary>
      /// For Enabled, the value is written to ECBinderEnabled and not to the Enabled member the
      /// getter reads, so a later read comes from Enabled rather than directly from what was
      /// written here.
      /// </summary>
      private static void SetBooleanDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, bool value)
         {
         switch ((PropertyIndex) propertyData)
            {
            case PropertyIndex.Enabled                        : (instanceData as CurveWidening).ECBinderEnabled = value; break;
            case PropertyIndex.UseSpiralLengthForTransition   : (instanceData as CurveWidening).UseSpiralLengthForTransition = value; break;
            case PropertyIndex.ChangedToDisabled              : (instanceData as CurveWidening).ChangedToDisabled = value; break;
            }
         }

      /// <summary>
      /// For Overlap, reads the OptionEntry from the instance and hands back its OptionEntryHandle;
      /// every other tag yields a null handle. The out parameter is assigned on both paths, as C#
      /// requires.
      /// </summary>
      private static void GetOptionDelegate  (out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue)
         {
         switch ((PropertyIndex) propertyData)
            {
            case PropertyIndex.Overlap :
               OptionEntry<CurveWideningOverlap> optionEntry = (instanceData as CurveWidening).Overlap;
               optionEntryHandle = optionEntry.OptionEntryHandle;
               return;
            default :
               optionEntryHandle = null;
               break;
            }
         }

      /// <summary>
      /// Wraps the incoming handle in a new OptionEntry&lt;CurveWideningOverlap&gt; rather than
      /// changing the existing entry; other tags are ignored.
      /// </summary>
      private static void SetOptionDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue, OptionEntryHandle value)
         {
         switch ((PropertyIndex) propertyData)
            {
            case PropertyIndex.Overlap : (instanceData as CurveWidening).Overlap = new OptionEntry<CurveWideningOverlap> (value); break;
            }
         }

      /// <summary>
      /// Unknown tags return -1 rather than 0.
      /// </summary>
      private static int GetInt32Delegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
         {
         if (PropertyIndex.Priority == (PropertyIndex) propertyData)
            {
            return (instanceData as CurveWidening).Priority;
            }

         return -1;
         }

      /// <summary>
      /// Writes Priority only; other tags are ignored.
      /// </summary>
      private static void SetInt32Delegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, int value)
         {
         if (PropertyIndex.Priority == (PropertyIndex) propertyData)
            {
            (instanceData as CurveWidening).Priority = value;
            }
         }

      /// <summary>
      /// Returns the CorridorRuleHolder only for the relationship named CorridorRule__CurveWidening
      /// in the Backward direction, and any other relationship or direction gets null. Unlike the
      /// value delegates, this uses a direct cast, so an instance that is not a CurveWidening
      /// throws InvalidCastException.
      /// </summary>
      private static IObjectHolder GetObjectHolder (object instance, DirectedRelationship relation)
         {
         IObjectHolder objectHolder = null;

         if (relation.RelationshipClass.Name == "CorridorRule__CurveWidening" && RelatedInstanceDirection.Backward == relation.RelatedDirection)
            {
            return ((CurveWidening) instance).CorridorRuleHolder;
            }

         return objectHolder;
         }

      /// <summary>
      /// Stores the holder under the same name and direction test as GetObjectHolder; holders for
      /// other relationships are dropped without notice.
      /// </summary>
      private static void SetObjectHolder (object instance, DirectedRelationship relation, IObjectHolder holder)
         {
         if (relation.RelationshipClass.Name == "CorridorRule__CurveWidening" && RelatedInstanceDirection.Backward == relation.RelatedDirection)
            {
            ((CurveWidening) instance).CorridorRuleHolder = holder;
            }
         }
      }
   }
