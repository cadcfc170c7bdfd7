/*
 * Binds the named entity set hierarchy to lightweight EC classes. ECNamedEntitySetBinder lazily
 * builds the abstract NamedEntitySet class on top of the ECEntityBinder class. The referencing and
 * embedding binders each create an abstract subclass from it, using a private substitute as
 * factory. Each subclass registers a named-list getter and setter that expose the set's Entities
 * for one relationship, in the forward direction only.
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
public class ECNamedEntitySetReferencingBinder : ECClassBinder<ECNamedEntitySetReferencingBinder>
  {
    #region InitClass

    private const string CLASS_NamedEntitySetReferencing = "NamedEntitySetReferencing";

    protected override string ClassName
      {
      get
        {
        return CLASS_NamedEntitySetReferencing;
        }
      }
      
    protected override void DoCreateClass ()
      {
      // Evaluating the base argument builds the NamedEntitySet class through
      // ECNamedEntitySetBinder.Class if it does not exist yet.
      CreateAbstractClass <NamedEntitySetReferencing, UnknownSubstitute> (ECNamedEntitySetBinder.Class, UnknownSubstitute.Create);
      }


    /// <summary>
    /// Concrete NamedEntitySetReferencing with no extra members, given to CreateAbstractClass as
    /// the factory.
    /// </summary>
    private sealed class UnknownSubstitute : NamedEntitySetReferencing
      {
      internal UnknownSubstitute ()
      {
        }
      internal static UnknownSubstitute Create()
        {
        return new UnknownSubstitute();
        }
       }

    protected override void SetupClass (ModelLightweightClass lwClass)
      {
      lwClass.SetNamedObjectListDelegates (SetNamedObjectList, GetNamedObjectList);
      }

    #endregion

    /// <summary>
    /// Stores the list as Entities only for the forward direction of
    /// NamedEntitySetReferencing__NamedEntityReferenced; other relationships and the backward
    /// direction are ignored. GetNamedObjectList reads back under the same test and returns null
    /// otherwise.
    /// </summary>
    public static void SetNamedObjectList (object instance, Bentley.ECObjects.Schema.DirectedRelationship relation, Bentley.RalmeNo.Objects.INamedList list)
      {
      if (relation.RelationshipClass.Name == "NamedEntitySetReferencing__NamedEntityReferenced")
        {
        if (relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Forward)
          {
          ((NamedEntitySetReferencing) instance).Entities = list;
          }
        }
      }
      
    public static Bentley.RalmeNo.Objects.INamedList GetNamedObjectList (object instance, Bentley.ECObjects.Schema.DirectedRelationship relation)
      {
      Bentley.RalmeNo.Objects.INamedList list = null;
      if (relation.RelationshipClass.Name == "NamedEntitySetReferencing__NamedEntityReferenced")
        {
        if (relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Forward)
          {
          list = ((NamedEntitySetReferencing) instance).Entities;
          }
        }

      return list;
      }
  }

public class ECNamedEntitySetEmbeddingBinder : ECClassBinder<ECNamedEntitySetEmbeddingBinder>
  {
    #region InitClass

    private const string CLASS_NamedEntitySetEmbedding = "NamedEntitySetEmbedding";

    protected override string ClassName
      {
      get
        {
        return CLASS_NamedEntitySetEmbedding;
        }
      }
      
    protected override void DoCreateClass ()
      {
      // Same base as the referencing binder, so both subclasses share the single NamedEntitySet
      // class held in ECNamedEntitySetBinder.
      CreateAbstractClass <NamedEntitySetEmbedding, UnknownSubstitute> (ECNamedEntitySetBinder.Class, UnknownSubstitute.Create);
      }


    private sealed class UnknownSubstitute : NamedEntitySetEmbedding
      {
      internal UnknownSubstitute ()
      {
        }
      internal static UnknownSubstitute Create()
        {
        return new UnknownSubstitute();
        }
       }

    protected override void SetupClass (ModelLightweightClass lwClass)
      {
      lwClass.SetNamedObjectListDelegates (SetNamedObjectList, GetNamedObjectList);
      }

    #endregion

    /// <summary>
    /// Same pattern as the referencing binder but keyed on
    /// NamedEntitySetEmbedding__NamedEntityEmbedded; the two relationship names keep embedded and
    /// referenced lists apart.
    /// </summary>
    public static void SetNamedObjectList (object instance, Bentley.ECObjects.Schema.DirectedRelationship relation, Bentley.RalmeNo.Objects.INamedList list)
      {
      if (relation.RelationshipClass.Name == "NamedEntitySetEmbedding__NamedEntityEmbedded")
        {
        if (relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Forward)
          {
          ((NamedEntitySetEmbedding) instance).Entities = list;
          }
        }
      }
      
    /// <summary>
    /// Returns Entities for the forward embedded relationship and null for anything else.
    /// </summary>
    public static Bentley.RalmeNo.Objects.INamedList GetNamedObjectList (object instance, Bentley.ECObjects.Schema.DirectedRelationship relation)
      {
      Bentley.RalmeNo.Objects.INamedList list = null;
      if (relation.RelationshipClass.Name == "NamedEntitySetEmbedding__NamedEntityEmbedded")
        {
        if (relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Forward)
          {
          list = ((NamedEntitySetEmbedding) instance).Entities;
          }
        }

      return list;
      }
  }

public class ECNamedEntitySetBinder
  {
    #region InitClass

    /// <summary>
    /// Built once on first read of Class and shared by the referencing and embedding binders as
    /// their base.
    /// </summary>
    private static Bentley.RalmeNo.Objects.ModelLightweightClass m_class;
    private const string CLASS_NamedEntitySetBase = "NamedEntitySet";

    public static Bentley.RalmeNo.Objects.ModelLightweightClass Class
      {
      get
        {
        if (m_class == null)
          {
          m_class = Bentley.RalmeNo.Objects.ModelLightweightClass.CreateAbstract <NamedEntitySet> (CLASS_NamedEntitySetBase, ECClassBinder <ECEntityBinder>.Class);
          }
        return m_class;
        }
      }
    #endregion

    /// <summary>
    /// Static logger created on first use of the Logger type, reachable as Logger.Log.
    /// </summary>
    internal class Logger
      {
      public static Bentley.Logging.ILogger Log  {  get { return s_logger; }  }
      private static Bentley.Logging.ILogger          s_logger = Bentley.ECSystem.Logging.LoggerManager.CreateLogger("Civil.Model.ECNamedEntitySetBaseBinder");
      }
    }
  }
