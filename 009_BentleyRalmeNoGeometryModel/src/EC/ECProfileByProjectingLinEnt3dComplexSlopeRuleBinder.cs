/*
 * Describes ProfileByProjectingLinEnt3dComplexSlopeRule as a concrete lightweight EC class derived
 * from the class of ECBaseProfileByProjectingLineEnt3dRuleBinder. It has two option properties,
 * slope style and slope definition method, which share one option type and are told apart by their
 * int tag. It also registers object-holder delegates that bind the VariableSlopeEntity
 * relationship to the rule's VariableSlopeSetEntityHolder, and the class is marked through
 * ECHelpers for persistence in the master model. All of this is set up once, on the first read of
 * Class.
 */
using System ;
using Bentley.ECObjects.Instance ;
using Bentley.ECObjects.Schema ;
using Bentley.ECObjects.Lightweight ;

using Bentley.RalmeNo.Objects ;
using Bentley.RalmeNo.Formatting ;
using Bentley.RalmeNo.LinearGeometry ;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions ;
using Bentley.RalmeNo.TerrainModel ;



namespace Bentley.RalmeNo.GeometryModel.EC
{
//*******************************************************************************
// ECProfileByProjectingLinEnt3dComplexSlopeRuleBinder
//*******************************************************************************
public static class ECProfileByProjectingLinEnt3dComplexSlopeRuleBinder
  {
  #region Class
    private const string CLASS_ProfileByProjectingLinEnt3dComplexSlopeRule             = "ProfileByProjectingLinEnt3dComplexSlopeRule" ;
    private const string PROP_ProfileByProjectingLinEnt3dComplexSlopeRule_SlopeStyle   = "SlopeStyle" ;
    private const string PROP_ProfileByProjectingLinEnt3dComplexSlopeRule_SlopeDefinitionMethod   = "SlopeDefinitionMethod" ;
    /// <summary>
    /// Unlike the two property names, this string is compared with the relationship class name in
    /// the object-holder delegates. The comparison is an exact, case-sensitive string equality, so
    /// it must match that relationship's name exactly.
    /// </summary>
    private const string PROP_ProfileByProjectingLinEnt3dComplexSlopeRule_VariableSlopeEntity     = "ProfileByProjectingLinEnt3dComplexSlopeRule__VariableSlopeEntity" ;
    /// <summary>
    /// SlopeStyle is tagged 6 and SlopeDefinitionMethod 7; the delegates receive these values as
    /// propertyData.
    /// </summary>
    enum PropertyIndex
      {
      SlopeStyle = 6,
      SlopeDefinitionMethod = 7,
      }

    static private ModelLightweightClass  m_class = null ;
    public  static new ModelLightweightClass  Class
      {
      get
        {
        if (null == m_class)
          {
          ModelLightweightClass baseClass = ECBaseProfileByProjectingLineEnt3dRuleBinder.Class;
          // The factory is wrapped explicitly in a
          // Func<ProfileByProjectingLinEnt3dComplexSlopeRule> that creates each new instance
          // through the rule's Create().
          m_class = Bentley.RalmeNo.Objects.ModelLightweightClass.Create<ProfileByProjectingLinEnt3dComplexSlopeRule>
          (
            CLASS_ProfileByProjectingLinEnt3dComplexSlopeRule,
            baseClass,
            new System.Func< ProfileByProjectingLinEnt3dComplexSlopeRule > 
            (
            delegate()
              {
              return ProfileByProjectingLinEnt3dComplexSlopeRule.Create() ;
              }
            )
          ) ;
          // Applies the same master-model persistence setting that is also used for
          // ProfileByProjectingLinEnt3dRule.
          ECHelpers.SetRuleShouldBePersistedInMasterModel(m_class) ;
          // Registers the pair of delegates through which a relationship's holder is stored on and
          // fetched from a rule instance; both act only on the VariableSlopeEntity relationship.
          m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder) ;
          // slope style
          LightweightOptionType.ValueDelegate  getDelegate1 = GetOptionDelegate ;
          LightweightOptionType.SetDelegate    setDelegate1 = SetOptionDelegate ;
          // One option type serves both properties; the tag passed to each LightweightProperty is
          // what separates them in the delegates.
          LightweightOptionType optionLwt = new  LightweightOptionType ( getDelegate1, setDelegate1 ) ;
          LightweightProperty  lwp = new LightweightProperty (PROP_ProfileByProjectingLinEnt3dComplexSlopeRule_SlopeStyle, optionLwt, PropertyIndex.SlopeStyle ) ;
          m_class.Add ( lwp ) ;
          // slope definition method
          lwp = new LightweightProperty (PROP_ProfileByProjectingLinEnt3dComplexSlopeRule_SlopeDefinitionMethod, optionLwt, PropertyIndex.SlopeDefinitionMethod ) ;
          m_class.Add ( lwp ) ;
          }
        return m_class ;
        }
      }
    #endregion Class
    #region LightWeight Delegates
    /// <summary>
    /// Returns the rule's VariableSlopeSetEntityHolder when the relationship class name equals the
    /// VariableSlopeEntity name, and null for any other relationship. The instance must be a
    /// ProfileByProjectingLinEnt3dComplexSlopeRule, because the direct cast throws
    /// InvalidCastException otherwise.
    /// </summary>
    static private IObjectHolder GetObjectHolder ( object instance, Bentley.ECObjects.Schema.DirectedRelationship relation )
      {
      IObjectHolder  holder = null ;
      if (relation.RelationshipClass.Name == PROP_ProfileByProjectingLinEnt3dComplexSlopeRule_VariableSlopeEntity)
        return ((ProfileByProjectingLinEnt3dComplexSlopeRule) instance).VariableSlopeSetEntityHolder ;
      return holder ;
      }
    /// <summary>
    /// Stores the given holder on the rule for the VariableSlopeEntity relationship; a holder for
    /// any other relationship is ignored.
    /// </summary>
    static private void SetObjectHolder ( object instance, Bentley.ECObjects.Schema.DirectedRelationship relation, IObjectHolder holder )
      {
      if (relation.RelationshipClass.Name == PROP_ProfileByProjectingLinEnt3dComplexSlopeRule_VariableSlopeEntity)
        ((ProfileByProjectingLinEnt3dComplexSlopeRule) instance).VariableSlopeSetEntityHolder = holder ;
      }
    /// <summary>
    /// Maps tag 6 to the SlopeStyle entry and tag 7 to the SlopeMethod entry and returns that
    /// entry's handle.
    /// </summary>
    static private void GetOptionDelegate ( out OptionEntryHandle optionEntryHandle, Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal)
      {
      PropertyIndex  pi = (PropertyIndex)((int) propertyData) ;
      switch  (pi)
        {
        case PropertyIndex.SlopeStyle:
          {
          OptionEntry<ComplexSlopeStyle>  oEntry = (instanceData as ProfileByProjectingLinEnt3dComplexSlopeRule).SlopeStyle ;
          optionEntryHandle = oEntry.OptionEntryHandle ;
          }
          return ;
        case PropertyIndex.SlopeDefinitionMethod:
          {
          OptionEntry<SlopeDefinitionMethod>  oEntry = (instanceData as ProfileByProjectingLinEnt3dComplexSlopeRule).SlopeMethod ;
          optionEntryHandle = oEntry.OptionEntryHandle ;
          }
          return ;
        }
      // Reached only when the tag matches neither case, which gives a null handle.
      optionEntryHandle = null ;
      }

    /// <summary>
    /// Replaces SlopeStyle or SlopeMethod with a new OptionEntry wrapping the given handle; tags
    /// other than 6 and 7 fall through and nothing is written.
    /// </summary>
    static private void SetOptionDelegate ( Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal, OptionEntryHandle value)
      {
      PropertyIndex  pi = (PropertyIndex)((int) propertyData) ;
      switch  (pi)
        {
        case  PropertyIndex.SlopeStyle :
          (instanceData as ProfileByProjectingLinEnt3dComplexSlopeRule).SlopeStyle = new Bentley.RalmeNo.Objects.OptionEntry<ComplexSlopeStyle> ( value ) ;
          return ;
        case PropertyIndex.SlopeDefinitionMethod:
          (instanceData as ProfileByProjectingLinEnt3dComplexSlopeRule).SlopeMethod = new Bentley.RalmeNo.Objects.OptionEntry<SlopeDefinitionMethod> ( value ) ;
          return ;
        }
      }
    #endregion LightWeight Delegates
  }


} ;  // Namespace
