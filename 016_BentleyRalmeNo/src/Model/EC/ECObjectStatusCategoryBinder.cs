/*
 * Defines the lightweight EC class ObjectStatusCategory, derived from the Entity binder class, and
 * caches it in a static field on first access to Class. The class has a Visible boolean and a
 * CategoryType option property, both reached through delegates keyed by PropertyIndex. List
 * delegates expose the category's StatusObjects for the Forward direction of
 * REL_ObjectStatusCategory__ObjectStatus. The status binder handles the Reverse direction with a
 * single holder.
 */
using System;
using Bentley.ECObjects.Lightweight;
using Bentley.RalmeNo.Objects;
using static Bentley.RalmeNo.Model.EC.Constants;

namespace Bentley.RalmeNo.Model.EC
  {
  /// <summary>
  /// Binder class implementing EC Object ObjectStatusCategory
  /// </summary>
  public class ECObjectStatusCategoryBinder
    {
    /// <summary>
    /// ECObjects Lightweight Property Indexes
    /// </summary>
    private enum PropertyIndex : int
      {
        /// <summary>
        /// Used as property data and as case labels in the delegates, so the two values must stay
        /// distinct.
        /// </summary>
        CagtegoryType = 1,
        Visible       = 2
      };
    /// <summary>
    /// Binder class
    /// </summary>
    private static ModelLightweightClass        m_class;

    /// <summary>
    /// Both names are registered as properties in the Class getter.
    /// </summary>
    internal const string   PROP_ObjectStatusCategory_CategoryType  = @"ObjectStatusCategory_CategoryType";
    internal const string   PROP_ObjectStatusCategory_Visible       = @"ObjectStatusCategory_Visible";

    /// <summary>
    /// ModelLightweightClass object for this binder
    /// </summary>
    static public ModelLightweightClass       Class {
      get {
        // The first access builds the class and its delegates. Every later access returns the
        // cached instance.
        if (m_class == null)
          {
          // create new class which inherits from base class structural traits
          m_class = ModelLightweightClass.Create<ObjectStatusCategory>(CLASS_ObjectStatusCategory, ECClassBinder<ECEntityBinder>.Class, ObjectStatusCategory.Create);

          // create lightweight types
          LightweightBooleanType  boolType   = new LightweightBooleanType (new LightweightBooleanType.ValueDelegate (GetBooleanDelegate), new LightweightBooleanType.SetDelegate (SetBooleanDelegate));
          // The option type converts between the model's OptionEntry and the OptionEntryHandle
          // that the lightweight layer passes around.
          LightweightOptionType optionType = new LightweightOptionType (new LightweightOptionType.ValueDelegate (GetOptionDelegate), new LightweightOptionType.SetDelegate (SetOptionDelegate));

          // The list delegates are registered before the properties are added. Only the Forward
          // direction of the category relationship is answered.
          m_class.SetObjectListDelegates (new SetObjectListDelegate (SetObjectList), new GetObjectListDelegate (GetObjectList));

          LightweightProperty             prop;
          // Visible property
          prop = new LightweightProperty (PROP_ObjectStatusCategory_Visible, boolType, PropertyIndex.Visible);
          m_class.Add (prop);

          // Category Type property
          prop = new LightweightProperty (PROP_ObjectStatusCategory_CategoryType, optionType, PropertyIndex.CagtegoryType);
          // The index uses the CagtegoryType enum member exactly as spelled.
          m_class.Add (prop);
          }
        return m_class;
        }
      }

    /// <summary>
    /// Returns Object Collection from this binder to be used in Relationship.
    /// </summary>
    /// <param name="instance">The instance owning this relationship holder</param>
    /// <param name="relation">The Relationship being retrieved from this binder</param>
    private static System.Collections.IList  GetObjectList (object instance, Bentley.ECObjects.Schema.DirectedRelationship relation)
      {
      System.Collections.IList    list = null;
      // Returns the instance's StatusObjects list itself, not a copy. Any other relationship or
      // direction returns null.
      if ((relation.RelationshipClass.Name == REL_ObjectStatusCategory__ObjectStatus) && (relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Forward))
          list  = (instance as ObjectStatusCategory).StatusObjects;

      return list;
      }

    /// <summary>
    /// Sets Object on this binder for use in Relationship.
    /// </summary>
    /// <param name="instance">The instance owning this relationship holder</param>
    /// <param name="relation">The Relationship being set on this binder</param>
    /// <param name="list">The list to be set</param>
    private static void                   SetObjectList (object instance, Bentley.ECObjects.Schema.DirectedRelationship relation, System.Collections.IList list)
      {
      // Replaces the StatusObjects reference with the supplied list, but only for the Forward
      // direction of the category relationship.
      if ((relation.RelationshipClass.Name == REL_ObjectStatusCategory__ObjectStatus) && (relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Forward))
        (instance as ObjectStatusCategory).StatusObjects = list;
      }

    #region LightweightOptionType Delegates

    /// <summary>
    /// The out parameter is assigned on every path. A null CategoryType yields a null handle
    /// through the ?. operator, and an unhandled index also yields null.
    /// </summary>
    private static void GetOptionDelegate (out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propValue)
      {
      switch ((PropertyIndex)propertyData)
        {
        case PropertyIndex.CagtegoryType:
          {
          var    value = (instanceData as ObjectStatusCategory).CategoryType;
          optionEntryHandle   = value?.OptionEntryHandle;
          break;
          }
        default:
          optionEntryHandle   = null;
          break;
        }
      }

    /// <summary>
    /// Each set wraps the incoming handle in a new OptionEntry of ObjectStatusCategoryType, so the
    /// previous entry object is replaced rather than changed. Any other index is ignored.
    /// </summary>
    private static void SetOptionDelegate (object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propValue, OptionEntryHandle value)
      {
      switch ((PropertyIndex)propertyData)
        {
        case PropertyIndex.CagtegoryType:
          (instanceData as ObjectStatusCategory).CategoryType = new OptionEntry<ObjectStatusCategory.ObjectStatusCategoryType> (value);

          break;
        default:
          break;
        }
      }
    #endregion LightweightOptionType Delegates


    #region LightweightBooleanType Delegates
    /// <summary>
    /// There is no default case, so any index other than Visible falls out of the switch and
    /// returns false.
    /// </summary>
    private static bool GetBooleanDelegate (object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal)
      {
      switch ((PropertyIndex)propertyData)
        {
        case PropertyIndex.Visible:
          return (instanceData as ObjectStatusCategory).Visible;
          }
      return false;
      }

    /// <summary>
    /// Any index other than Visible leaves the instance unchanged.
    /// </summary>
    private static void SetBooleanDelegate (object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal, bool value)
      {
      switch ((PropertyIndex)propertyData)
        {
        case PropertyIndex.Visible:
          (instanceData as ObjectStatusCategory).Visible = value;
          break;
        }
      }
    #endregion LightweightBooleanType Delegates
    }
  }
