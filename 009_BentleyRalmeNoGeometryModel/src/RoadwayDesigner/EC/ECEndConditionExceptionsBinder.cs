/*
 * Exposes EndConditionExceptions objects as a lightweight EC class named EndConditionExceptions,
 * derived from the ECBaseCorridorElementBinder class and flagged through
 * ECHelpers.SetClassIsGraphicAttribute. The Class getter builds the class once, adds four
 * properties (two strings, one option and one boolean) and caches it in a static field. The string
 * delegates pick their member by the property's name, while the option and boolean delegates
 * switch on the PropertyIndex tag. Object holder delegates tie an instance to its corridor rule
 * through the CorridorRule__EndConditionExceptions relationship.
 */
using System;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;

using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner.EC
   {
   public class ECEndConditionExceptionsBinder
      {
      private static ModelLightweightClass m_class;
      private ECEndConditionExceptionsBinder () { }
      /// <summary>
      /// The Value tag marks the property whose schema name is XMLFragment_Value, not a name with
      /// the EndConditionExceptions_ prefix.
      /// </summary>
      private enum PropertyIndex
         {
         Enabled,
         Type,
         Description,
         Mode,
         Value
         }

      private const string PROP_EndConditionExceptions_Enabled     = "EndConditionExceptions_Enabled";
      private const string PROP_EndConditionExceptions_Description = "EndConditionExceptions_Description";
      private const string PROP_EndConditionExceptions_Mode = "EndConditionExceptions_Mode";
      private const string CLASS_EndConditionExceptions             = "EndConditionExceptions";
      private const string PROP_XMLFragment_Value = "XMLFragment_Value";

      public static ModelLightweightClass Class
         {
         get
            {
            if (null == m_class)
               {
               // Passes the class from ECBaseCorridorElementBinder as the base, so its getter runs
               // first, and passes EndConditionExceptions.Create as the factory.
               m_class = ModelLightweightClass.Create<EndConditionExceptions> (CLASS_EndConditionExceptions, ECBaseCorridorElementBinder.Class, EndConditionExceptions.Create);
               ECHelpers.SetClassIsGraphicAttribute (m_class);

               LightweightStringType StringType = new LightweightStringType (GetStringDelegate, SetStringDelegate);
               // Description is marked through ECHelpers.SetPropertyIgnoreInSnapShot; the Value
               // property that shares this string type is not.
               IECProperty DescriptionProp = new LightweightProperty (PROP_EndConditionExceptions_Description, StringType, PropertyIndex.Description);
               ECHelpers.SetPropertyIgnoreInSnapShot (DescriptionProp);
               m_class.Add (DescriptionProp);
               m_class.Add (new LightweightProperty(PROP_XMLFragment_Value,         StringType,  PropertyIndex.Value));

               LightweightOptionType  OptionType = new LightweightOptionType (GetOptionDelegate, SetOptionDelegate);
               m_class.Add (new LightweightProperty (PROP_EndConditionExceptions_Mode, OptionType, PropertyIndex.Mode));

               // Assigning the method groups to typed delegate variables first works the same as
               // passing them straight to the constructor, as is done for the other types.
               LightweightBooleanType.ValueDelegate BooleanGetDelegate = GetBooleanDelegate;
               LightweightBooleanType.SetDelegate BooleanSetDelegate = SetBooleanDelegate;
               LightweightBooleanType BooleanType = new LightweightBooleanType(BooleanGetDelegate, BooleanSetDelegate);
               m_class.Add(new LightweightProperty(PROP_EndConditionExceptions_Enabled, BooleanType, PropertyIndex.Enabled));

               // Registers the holder delegates used for the corridor rule relationship.
               m_class.SetObjectHolderDelegates (SetObjectHolder, GetObjectHolder);
               }

            return m_class;
            }
         }

      /// <summary>
      /// Selects the member by propVal.Property.Name rather than by propertyData, so it depends on
      /// the same constants used at registration; unknown names give an empty string. The hard cast
      /// throws InvalidCastException if the instance is not an EndConditionExceptions.
      /// </summary>
      private static string GetStringDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
         {
         EndConditionExceptions endConditionExceptions = (EndConditionExceptions) instanceData;

         switch (propVal.Property.Name)
            {
            case PROP_EndConditionExceptions_Description : return endConditionExceptions.Description;
            case PROP_XMLFragment_Value: return endConditionExceptions.Value;
            }

         return "";
         }

      /// <summary>
      /// Uses the same name-based choice as the getter; writes for other names are ignored.
      /// </summary>
      private static void SetStringDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, string value)
         {
         EndConditionExceptions endConditionExceptions = (EndConditionExceptions) instanceData;

         switch (propVal.Property.Name)
            {
            case PROP_EndConditionExceptions_Description : endConditionExceptions.Description = value; break;
            case PROP_XMLFragment_Value: endConditionExceptions.Value = value; break;
            }
         }

      /// <summary>
      /// Returns the handle of the Mode OptionEntry; any other tag sets the out handle to null.
      /// </summary>
      private static void GetOptionDelegate  (out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue)
         {
            switch ((PropertyIndex)propertyData)
            {
            case PropertyIndex.Mode:
               OptionEntry<EndConditionExceptionsMode> optionEntry = (instanceData as EndConditionExceptions).Mode;
               optionEntryHandle = optionEntry.OptionEntryHandle;
               return;
            default:
               optionEntryHandle = null;
               break;
            }
         }

      /// <summary>
      /// Replaces Mode with a new OptionEntry&lt;EndConditionExceptionsMode&gt; built from the
      /// handle; other tags are ignored.
      /// </summary>
      private static void SetOptionDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue, OptionEntryHandle value)
         {
            switch ((PropertyIndex)propertyData)
            {
            case PropertyIndex.Mode: (instanceData as EndConditionExceptions).Mode = new OptionEntry<EndConditionExceptionsMode>(value); break;
            }
         }


      /// <summary>
      /// Enabled is the only boolean property, and other tags read as false. Unlike the curve
      /// widening binder, the setter here writes the same Enabled member that this getter reads.
      /// </summary>
      private static bool GetBooleanDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
         {
         if (PropertyIndex.Enabled == (PropertyIndex)propertyData)
            {
            return (instanceData as EndConditionExceptions).Enabled;
            }


         return false;
         }

      private static void SetBooleanDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, bool value)
         {
         if (PropertyIndex.Enabled == (PropertyIndex)propertyData)
            {
            (instanceData as EndConditionExceptions).Enabled = value;
            }
         }


      /// <summary>
      /// Gives the CorridorRuleHolder only for CorridorRule__EndConditionExceptions in the Backward
      /// direction, and null otherwise.
      /// </summary>
      private static IObjectHolder GetObjectHolder (object instance, DirectedRelationship relation)
         {
         IObjectHolder objectHolder = null;

         if (relation.RelationshipClass.Name == "CorridorRule__EndConditionExceptions" && RelatedInstanceDirection.Backward == relation.RelatedDirection)
            {
            return ((EndConditionExceptions) instance).CorridorRuleHolder;
            }

         return objectHolder;
         }

      /// <summary>
      /// Stores the holder under the same name and direction test; anything else is ignored.
      /// </summary>
      private static void SetObjectHolder (object instance, DirectedRelationship relation, IObjectHolder holder)
         {
         if (relation.RelationshipClass.Name == "CorridorRule__EndConditionExceptions" && RelatedInstanceDirection.Backward == relation.RelatedDirection)
            {
            ((EndConditionExceptions) instance).CorridorRuleHolder = holder;
            }
         }
      }
   }
