/*
 * Binds three domain types to lightweight EC classes, each built lazily by its own static Class
 * getter. TimeStampedRuleInterest gains a double Time property reached through index-keyed
 * accessor delegates. ElementTemplate becomes an implicit class with a second base, a holder back
 * to its root file and proxy-based persistence. RootFile becomes an implicit class whose three
 * collection relationships are filled through enumerable delegates. RootFile__ElementTemplate is
 * handled from both ends: RootFile receives the template list and each ElementTemplate keeps the
 * root file holder.
 */
using Bentley.ECObjects;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.XML;
using Bentley.EC.Persistence.Operations;
using Bentley.EC.Persistence.Query;
using Bentley.Geometry;
using Bentley.GeoCoordinatesNET;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.Model.EC
{
public class ECTimeStampedRuleInterestBinder 
  {
    #region InitClass

    private static Bentley.RalmeNo.Objects.ModelLightweightClass m_class;
    private const string            CLASS_TimeStampedRuleInterest = "TimeStampedRuleInterest";
    private const string            PROP_TimeStampedRuleInterest_Time = "Time";
    private const string            PROP_TimeStampedRuleInterest_IsCloned = "IsCloned";

    public static Bentley.RalmeNo.Objects.ModelLightweightClass Class
      {
      get
        {
        if (m_class == null)
          {
          // Derived from the ECRuleInterestBinder class with TimeStampedRuleInterest.Create as
          // factory; only the Time property is registered here.
          m_class = Bentley.RalmeNo.Objects.ModelLightweightClass.Create <TimeStampedRuleInterest> (CLASS_TimeStampedRuleInterest, ECClassBinder <ECRuleInterestBinder>.Class, TimeStampedRuleInterest.Create);
          LightweightDoubleType valueType = new LightweightDoubleType (GetDoubleDelegate, SetDoubleDelegate);
          LightweightProperty prop = new LightweightProperty (PROP_TimeStampedRuleInterest_Time, valueType, PropertyIndex.Time);
          m_class.Add (prop);
          }
        return m_class;
        }
      }
      
    #endregion

    /// <summary>
    /// Returns Time for PropertyIndex.Time and 0.0 for any other index; SetDoubleDelegate writes
    /// Time under the same test and ignores other indices.
    /// </summary>
    private static double GetDoubleDelegate (object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal)
      {
      PropertyIndex propID = (PropertyIndex)propertyData;

      switch (propID)
        {
        case PropertyIndex.Time:
          return ((TimeStampedRuleInterest) instanceData).Time;
        }

      return default (double);
      }
      
    private static void SetDoubleDelegate (object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal, double value)
      {
      PropertyIndex propID = (PropertyIndex)propertyData;

      switch (propID)
        {
        case PropertyIndex.Time:
          ((TimeStampedRuleInterest) instanceData).Time = value;
          return;
        }
      }
      
    /// <summary>
    /// Passed as propertyData when the Time property is registered, and cast back in both
    /// delegates.
    /// </summary>
    private enum PropertyIndex
      {
      Time          = 1,
      IsCloned        = 2,
      }
  }

public class ECElementTemplateBinder
  {
    #region InitClass

    private const string            CLASS_ElementTemplate = "ElementTemplate";
    
    private static Bentley.RalmeNo.Objects.ModelLightweightClass m_class;

    public static Bentley.RalmeNo.Objects.ModelLightweightClass Class
      {
      get
        {
        if (m_class == null)
          {
          // The class is created, marked implicit and given holder delegates. It then gets
          // ECImplicitDgnEntityBaseBinder's class as an added base beside the entity base, and
          // finally persistence delegates.
          m_class = Bentley.RalmeNo.Objects.ModelLightweightClass.Create <ElementTemplate> (CLASS_ElementTemplate, ECClassBinder <ECEntityBinder>.Class, ElementTemplate.Create);
          Bentley.RalmeNo.Objects.ECHelpers.SetClassIsImplicit (m_class);
          m_class.SetObjectHolderDelegates (SetObjectHolder, GetObjectHolder);
          m_class.AddBaseClass (ECImplicitDgnEntityBaseBinder.Class);
          m_class.SetPersistenceDelegates (SetPersistentProxy, GetProxyForPersistence);
          }
        return m_class;
        }
      }

    #endregion

    
    /// <summary>
    /// Returns RootFileHolder for RootFile__ElementTemplate in either direction and null for other
    /// names; SetObjectHolder stores it under the same test.
    /// </summary>
    private static Bentley.RalmeNo.Objects.IObjectHolder GetObjectHolder (object instance, Bentley.ECObjects.Schema.DirectedRelationship relation)
      {
      Bentley.RalmeNo.Objects.IObjectHolder holder = null;
      if (relation.RelationshipClass.Name == "RootFile__ElementTemplate")
        {
        return ((ElementTemplate) instance).RootFileHolder;
        }
        
      return holder;
      }

    private static void SetObjectHolder (object instance, Bentley.ECObjects.Schema.DirectedRelationship relation, Bentley.RalmeNo.Objects.IObjectHolder holder)
      {
      if (relation.RelationshipClass.Name == "RootFile__ElementTemplate")
        {
        ((ElementTemplate) instance).RootFileHolder = holder;
        }
      }

    #region Persistence

    /// <summary>
    /// Hands the proxy captured by GetProxyForPersistence to AssignElementTemplateProxy; the bag
    /// must be an ElementTemplatePersistenceBag or the cast throws.
    /// </summary>
    private static void SetPersistentProxy (object obj, Bentley.RalmeNo.Objects.PersistenceBag proxy)
      {
      ElementTemplate ent = (ElementTemplate)  obj;
      ElementTemplatePersistenceBag pr = (ElementTemplatePersistenceBag) proxy;
      ent.AssignElementTemplateProxy (pr.Proxy);
      
      }

    /// <summary>
    /// Snapshots the template's current Proxy through the entity constructor of the bag.
    /// </summary>
    private static Bentley.RalmeNo.Objects.PersistenceBag GetProxyForPersistence (object obj)
      {
      return new ElementTemplatePersistenceBag ((ElementTemplate)  obj);
      }
    
    /// <summary>
    /// Carries a single IElementTemplateProxy; the second constructor reads it straight from an
    /// ElementTemplate, and the bag exposes it read-only.
    /// </summary>
    public class ElementTemplatePersistenceBag : Bentley.RalmeNo.Objects.PersistenceBag
      {
      private ElementTemplate.IElementTemplateProxy m_proxy;

      public ElementTemplatePersistenceBag (double date, ElementTemplate.IElementTemplateProxy proxy)
        {
        m_proxy                         = proxy;
        }
      
      public ElementTemplatePersistenceBag (ElementTemplate ent)
        {
        m_proxy                     = ent.Proxy;
        }
            
      public ElementTemplate.IElementTemplateProxy Proxy
        {
        get
          {
          return m_proxy;
          }
        }
      }

    #endregion
  }

  public class ECRootFileBinder
  {
    #region InitClass

    private const string CLASS_RootFile = "RootFile";
    
    private static Bentley.RalmeNo.Objects.ModelLightweightClass m_class;

    public static Bentley.RalmeNo.Objects.ModelLightweightClass Class
      {
      get
        {
        if (m_class == null)
          {
          // Derived from the ECEntityBinder class with RootFile.Create as factory and marked
          // implicit; it registers only enumerable delegates and no properties.
          m_class = Bentley.RalmeNo.Objects.ModelLightweightClass.Create <RootFile> (CLASS_RootFile, ECClassBinder <ECEntityBinder>.Class, RootFile.Create);
          Bentley.RalmeNo.Objects.ECHelpers.SetClassIsImplicit (m_class);
          Bentley.RalmeNo.Objects.HasEnumerableDelegateForRelationDelegate hdl = HasEnumerableHandler;
          Bentley.RalmeNo.Objects.SetObjectEnumerableDelegate setDlg = SetObjectEnumerableHandler;
          m_class.SetObjectEnumerableDelegates (setDlg, hdl);
          }
        return m_class;
        }
      }

    #endregion
    
    /// <summary>
    /// Routes the forward direction of each of three relationships to its own RootFile collection:
    /// ElementTemplate to ElementsTemplates, DimensionStyle to DimensionStyles, and DgnTextStyle to
    /// DgnTextStyles. Backward calls and unknown names change nothing.
    /// </summary>
    private static void SetObjectEnumerableHandler (object instance, Bentley.ECObjects.Schema.DirectedRelationship relation, System.Collections.IEnumerable list)
      {
      RootFile rootFile = instance as RootFile;
      switch (relation.RelationshipClass.Name)
        {
        case "RootFile__ElementTemplate":
          {
          if (relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Forward)
            rootFile.ElementsTemplates = list;
          break;
          }
        case "RootFile__DimensionStyle":
          {
          if (relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Forward)
            rootFile.DimensionStyles = list;
          break;
          }
        case "RootFile__DgnTextStyle":
          {
          if (relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Forward)
            rootFile.DgnTextStyles = list;
          break;
          }
        }
      }

    /// <summary>
    /// Answers true for the same three names SetObjectEnumerableHandler switches on, in either
    /// direction, so adding a collection relationship means editing both methods.
    /// </summary>
    private static bool HasEnumerableHandler (Bentley.ECObjects.Schema.DirectedRelationship relation)
      {
      if (relation.RelationshipClass.Name == "RootFile__ElementTemplate")
        {
        return true;
        }
      if (relation.RelationshipClass.Name == "RootFile__DimensionStyle")
        {
        return true;
        }
      if (relation.RelationshipClass.Name == "RootFile__DgnTextStyle")
        {
        return true;
        }
      return false;
      }
      
  }
}
