/*
 * Binds the CivilModel domain object to a lightweight EC class so the EC framework can read and
 * write it. The Class getter builds the class once, on first access, and wires static delegates
 * into it. These are boolean and binary property accessors keyed by PropertyIndex, handlers that
 * map relationship names to the model's list, holder and enumerable fields, and a pair that copies
 * state into and out of a persistence bag. The delegates treat their object argument as a
 * CivilModel.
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
public sealed class ECCivilModelBinder
  {
    #region InitClass

    /// <summary>
    /// Built lazily by Class and then reused; stays null until the first read of Class.
    /// </summary>
    private static Bentley.RalmeNo.Objects.ModelLightweightClass m_class;

    private const string CLASS_CivilModel = "CivilModel";
    private const string PROP_CivilModel_Active = "CivilModel_Active";
    private const string PROP_CivilModel_Name = "CivilModel_Name";
    private const string PROP_CivilModel_SyncId = "CivilModel_SyncId";

    public static Bentley.RalmeNo.Objects.ModelLightweightClass Class
      {
      get
        {
        if (m_class == null)
          {
          // The class is derived from the ECEntityBinder class and uses CivilModel.Create as its
          // factory.
          m_class = Bentley.RalmeNo.Objects.ModelLightweightClass.Create <CivilModel> (CLASS_CivilModel, ECClassBinder <ECEntityBinder>.Class, CivilModel.Create);
          m_class.SetObjectHolderDelegates (SetObjectHolder, GetObjectHolder);
          // HasEnumerableHandler answers only for CivilModel__RootFile, so that is the only
          // relationship this enumerable pair deals with.
          Bentley.RalmeNo.Objects.HasEnumerableDelegateForRelationDelegate hdl = HasEnumerableHandler;
          Bentley.RalmeNo.Objects.SetObjectEnumerableDelegate setDlg = SetObjectEnumerableHandler;
          m_class.SetObjectEnumerableDelegates (setDlg, hdl);
          LightweightBooleanType valueType = new LightweightBooleanType (GetBooleanDelegate, SetBooleanDelegate);
          // The PropertyIndex given here comes back as propertyData in the accessor delegates,
          // which switch on it. For example, reading CivilModel_Active passes
          // PropertyIndex.IsActive, and GetBooleanDelegate returns the model's IsActive.
          LightweightProperty prop = new LightweightProperty (PROP_CivilModel_Active, valueType, PropertyIndex.IsActive);
          m_class.Add (prop);
          LightweightBinaryType binaryType = new LightweightBinaryType (GetBinaryDelegate, SetBinaryDelegate);
          // prop is reused, so the call after Add marks the SyncId property, not
          // CivilModel_Active, to be ignored in snapshots.
          prop = new LightweightProperty (PROP_CivilModel_SyncId, binaryType, PropertyIndex.SyncId);
          m_class.Add (prop);
          Bentley.RalmeNo.Objects.ECHelpers.SetPropertyIgnoreInSnapShot (prop);
          m_class.SetObjectListDelegates (SetObjectList, GetObjectList);
          m_class.SetPersistenceDelegates (SetPersistentProxy, GetProxyForPersistence);
          }
        return m_class;
        }
      }

    #endregion

    /// <summary>
    /// Any index other than IsActive yields false; the binder registers no other boolean property.
    /// </summary>
    private static bool GetBooleanDelegate (object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal)
      {
      PropertyIndex propID = (PropertyIndex)propertyData;

      switch (propID)
        {
        case PropertyIndex.IsActive:
          return ((CivilModel) instanceData).IsActive;
        }

      return default (bool);
      }
      
    private static void SetBooleanDelegate (object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal, bool value)
      {
      PropertyIndex propID = (PropertyIndex)propertyData;

      switch (propID)
        {
        case PropertyIndex.IsActive:
          ((CivilModel) instanceData).IsActive = value;
          return;
        }
      }
      
      
    /// <summary>
    /// SyncId is exposed as bytes: ToByteArray on read, while SetBinaryDelegate rebuilds it with
    /// the SyncId byte constructor, so the two conversions must stay symmetric.
    /// </summary>
    private static void GetBinaryDelegate (out byte[] byteArray, object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal)
      {
      PropertyIndex propID = (PropertyIndex)propertyData;

      switch (propID)
        {
        case PropertyIndex.SyncId:
          byteArray = ((CivilModel) instanceData).SyncId.ToByteArray();
          return;
        }

      byteArray = new byte[] {0x00};
      }
      
    private static void SetBinaryDelegate (object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal, ref byte[] byteArray)
      {
      PropertyIndex propID = (PropertyIndex)propertyData;

      switch (propID)
        {
        case PropertyIndex.SyncId:
          ((CivilModel) instanceData).SyncId = new Bentley.RalmeNo.Objects.SyncId(byteArray);
          return;
        }
      }
      

    /// <summary>
    /// Returns the model's DataSetModelList only for the forward direction of
    /// CivilModel__DataSetModel; any other relationship or direction gives null. The other end of
    /// the same relationship is served by ECDataSetModelBinder.GetObjectHolder through
    /// DataSetModel.CivilModelHolder.
    /// </summary>
    private static System.Collections.IList GetObjectList (object instance, Bentley.ECObjects.Schema.DirectedRelationship relation)
      {
      System.Collections.IList enumerable = null;
      if (relation.RelationshipClass.Name == "CivilModel__DataSetModel")
        {
        if (relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Forward)
          {
          enumerable = ((CivilModel) instance).DataSetModelList;
          }
        }
        
      return enumerable;
      }

    /// <summary>
    /// Mirror of GetObjectList: stores the list only for forward CivilModel__DataSetModel and
    /// ignores every other call.
    /// </summary>
    private static void SetObjectList (object instance, Bentley.ECObjects.Schema.DirectedRelationship relation, System.Collections.IList list)
      {
      if (relation.RelationshipClass.Name == "CivilModel__DataSetModel")
        {
        if (relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Forward)
          {
          ((CivilModel) instance).DataSetModelList = list;
          }
        }
      }
      
    /// <summary>
    /// Picks one of three status-category holders by relationship name, without checking direction;
    /// unmatched names return null.
    /// </summary>
    private static Bentley.RalmeNo.Objects.IObjectHolder GetObjectHolder (object instance, Bentley.ECObjects.Schema.DirectedRelationship relation)
      {
      Bentley.RalmeNo.Objects.IObjectHolder holder = null;
      switch (relation.RelationshipClass.Name)
        {
        case "CivilModel__ObjectStatusCategory_Error":
          {
          return ((CivilModel) instance).ErrorsCatetoryHolder;
          }
        case "CivilModel__ObjectStatusCategory_Warning":
          {
          return ((CivilModel) instance).WarningsCategoryHolder;
          }
        case "CivilModel__ObjectStatusCategory_Information":
          {
          return ((CivilModel) instance).InformationCategoryHolder;
          }
        }
        
      return holder;
      }

    /// <summary>
    /// Stores the holder under the same three names GetObjectHolder reads, so a name added to one
    /// switch must be added to the other.
    /// </summary>
    private static void SetObjectHolder (object instance, Bentley.ECObjects.Schema.DirectedRelationship relation, Bentley.RalmeNo.Objects.IObjectHolder holder)
      {
      switch (relation.RelationshipClass.Name)
        {
        case "CivilModel__ObjectStatusCategory_Error":
          {
          ((CivilModel) instance).ErrorsCatetoryHolder = holder;
          break;
          }
        case "CivilModel__ObjectStatusCategory_Warning":
          {
          ((CivilModel) instance).WarningsCategoryHolder = holder;
          break;
          }
        case "CivilModel__ObjectStatusCategory_Information":
          {
          ((CivilModel) instance).InformationCategoryHolder = holder;
          break;
          }
        }
      }

    /// <summary>
    /// Assigns RootFileHolder for the forward direction of CivilModel__RootFile only; the backward
    /// direction and other names leave the model unchanged.
    /// </summary>
    private static void SetObjectEnumerableHandler (object instance, Bentley.ECObjects.Schema.DirectedRelationship relation, System.Collections.IList list)
      {
      CivilModel civModel = instance as CivilModel;
      if (relation.RelationshipClass.Name == "CivilModel__RootFile" && relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Forward)
        {
        civModel.RootFileHolder = list;
        }
      }

    /// <summary>
    /// Answers true for CivilModel__RootFile in either direction, while SetObjectEnumerableHandler
    /// acts only on the forward one.
    /// </summary>
    private static bool HasEnumerableHandler (Bentley.ECObjects.Schema.DirectedRelationship relation)
      {
      if (relation.RelationshipClass.Name == "CivilModel__RootFile")
        {
        return true;
        }
      return false;
      }
      
    #region Persistence

    /// <summary>
    /// Restores ModelName, IsActive, FileName and GCS from the bag GetProxyForPersistence produced;
    /// the cast throws InvalidCastException if a different bag type is passed.
    /// </summary>
    private static void SetPersistentProxy (object obj, Bentley.RalmeNo.Objects.PersistenceBag proxy)
      {
      CivilModel ent = (CivilModel)  obj;
      CivilModelPersistenceBag pr = (CivilModelPersistenceBag) proxy;
      ent.ModelName               = pr.ModelName;
      ent.IsActive                = pr.IsActive;
      ent.FileName                = pr.FileName;
      ent.GCS                     = pr.GCS;
      }

    /// <summary>
    /// Snapshots the values that SetPersistentProxy later copies back onto a model.
    /// </summary>
    private static Bentley.RalmeNo.Objects.PersistenceBag GetProxyForPersistence (object obj)
      {
      CivilModel tm               = (CivilModel)  obj;
      return new CivilModelPersistenceBag (tm.LastModified, tm.ModelName, tm.FileName, tm.IsActive, tm.GCS);
      }
    
    /// <summary>
    /// Read-only carrier for the four values; it has no setters, so a bag cannot change after
    /// construction.
    /// </summary>
    public class CivilModelPersistenceBag : Bentley.RalmeNo.Objects.PersistenceBag
      {
      private string            m_modelName;
      private bool              m_isActive;
      private string            m_fileName;
      private BaseGCS           m_gcs;

      public CivilModelPersistenceBag (double date, string modelName, string fileName, bool isActive, BaseGCS gcs)
        {
        m_modelName = modelName;
        m_isActive = isActive;
        m_fileName = fileName;
        m_gcs = gcs;
        }
            
      public string ModelName
        {
        get
          {
          return m_modelName;
          }
        }

      public string FileName
        {
        get
          {
          return m_fileName;
          }
        }

      public bool IsActive
        {
        get
          {
          return m_isActive;
          }
        }
      
      public BaseGCS GCS
        {
        get
          {
          return m_gcs;
          }
        }
      }
    
    /// <summary>
    /// Values handed to each LightweightProperty and cast back from propertyData; each must be
    /// unique among this class's properties.
    /// </summary>
    private enum PropertyIndex
      {
      IsActive              = 1,
      SyncId                =  2,
      }

    #endregion

  }
}
