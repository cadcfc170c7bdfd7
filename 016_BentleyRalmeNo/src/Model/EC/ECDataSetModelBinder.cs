/*
 * Binds the abstract DataSetModel type to the lightweight EC class of the same name through the
 * generic ECClassBinder pattern. The class is derived from the ECEntityBinder class and registers
 * holder delegates for the CivilModel__DataSetModel relationship. That relationship is the back
 * link of CivilModel.DataSetModelList, which ECCivilModelBinder handles.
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
public class ECDataSetModelBinder : ECClassBinder<ECDataSetModelBinder>
  {
    #region InitClass

    private const string CLASS_DataSetModel = "DataSetModel";

    protected override string ClassName
      {
      get
        {
        return CLASS_DataSetModel;
        }
      }
      
    protected override void DoCreateClass ()
      {
      CreateAbstractClass <DataSetModel, UnknownSubstitute> (ECClassBinder<ECEntityBinder>.Class, UnknownSubstitute.Create);
      }


    /// <summary>
    /// Concrete DataSetModel with no extra members, supplied through Create as the factory for
    /// CreateAbstractClass.
    /// </summary>
    private sealed class UnknownSubstitute : DataSetModel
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
      lwClass.SetObjectHolderDelegates (SetObjectHolder, GetObjectHolder);
      }

    #endregion

    
    /// <summary>
    /// Returns the DataSetModel's CivilModelHolder for CivilModel__DataSetModel in either direction
    /// and null for any other name; SetObjectHolder writes the same field under the same test.
    /// </summary>
    private static Bentley.RalmeNo.Objects.IObjectHolder GetObjectHolder (object instance, Bentley.ECObjects.Schema.DirectedRelationship relation)
      {
      Bentley.RalmeNo.Objects.IObjectHolder holder = null;
      if (relation.RelationshipClass.Name == "CivilModel__DataSetModel")
        {
        return ((DataSetModel) instance).CivilModelHolder;
        }
        
      return holder;
      }

    private static void SetObjectHolder (object instance, Bentley.ECObjects.Schema.DirectedRelationship relation, Bentley.RalmeNo.Objects.IObjectHolder holder)
      {
      if (relation.RelationshipClass.Name == "CivilModel__DataSetModel")
        {
        ((DataSetModel) instance).CivilModelHolder = holder;
        }
      }
  }
}
