/*
 * Binds the ConicSlope EC class to ConicSlopeEntity by building, on first access, a lightweight
 * class derived from the geometric component binder's class, with ConicSlopeEntity.Create as its
 * factory. The class is marked graphic and given a pair of holder delegates, so the persistence
 * layer can read and write an entity's CreateRuleHolder through the relationship named
 * REL_ConicSlopeEntity__CreatingRuleEntity.
 */
using System;
using Bentley.RalmeNo.GeometryModel.EC;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.EC;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.GeometryModel.ModelDetailing.EC
{
  /// <summary>
  /// Binder for the 'ConicSlope' EC class.
  /// </summary>
  public class ECConicSlopeBinder
  {
    #region Public Interface

    /// <summary>
    /// The class bound to the 'ConicSlope' EC class.
    /// </summary>
    public static ModelLightweightClass Class
    {
      get
      {
        if (m_class == null)
        {
          m_class = ModelLightweightClass.Create(CLASS_ConicSlope, ECClassBinder<ECGeometricComponentBinder>.Class,
                new System.Func<ConicSlopeEntity>(ConicSlopeEntity.Create));

          ECHelpers.SetClassIsGraphicAttribute(m_class);
          m_class.SetObjectHolderDelegates(new SetObjectHolderDelegate(SetObjectHolder), new GetObjectHolderDelegate(GetObjectHolder));
        }
        return (m_class);
      }
    }

    #endregion

    private static ModelLightweightClass m_class;
    private const string CLASS_ConicSlope = "ConicSlope";
    private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
    {
      ConicSlopeEntity cslopeEntity = (instance as ConicSlopeEntity);
      // Any other instance type or relationship name yields null, so no holder is exposed for that
      // relationship.
      if (null != cslopeEntity
        && relation.RelationshipClass.Name == "REL_ConicSlopeEntity__CreatingRuleEntity")
      {
        return cslopeEntity.CreateRuleHolder;
      }

      return null;
    }

    private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
    {
      ConicSlopeEntity cslopeEntity = (instance as ConicSlopeEntity);
      // Mismatched instances or relationships are ignored without error, matching GetObjectHolder
      // so reads and writes cover the same single relationship.
      if (null != cslopeEntity
        && relation.RelationshipClass.Name == "REL_ConicSlopeEntity__CreatingRuleEntity")
      {
        cslopeEntity.CreateRuleHolder = holder;
      }
    }
  }
}
