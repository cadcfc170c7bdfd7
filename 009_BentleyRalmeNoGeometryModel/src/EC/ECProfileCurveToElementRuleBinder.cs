/*
 * Defines the concrete lightweight EC class for ProfileCurveToElementRule, derived from the class
 * of ECProfileByElementRuleBinder, with two option properties, SolutionSelection and
 * VerticalCurveTypeSelection. Both share one LightweightOptionType. Its public get and set
 * delegates cast the instance to the rule and, by the property's int tag, read or replace the
 * rule's SolutionSelect or CurveGeometry entry. Class creates the definition on first use and
 * returns the cached object afterwards.
 */
using System ;
using Bentley.ECObjects.Instance ;
using Bentley.ECObjects.Schema ;
using Bentley.ECObjects.Lightweight ;

using Bentley.RalmeNo.Objects ;
using Bentley.RalmeNo.Formatting ;
using Bentley.RalmeNo.LinearGeometry ;
using Bentley.RalmeNo.CadSystem.Interfaces ;

using LwProperty      = Bentley.ECObjects.Lightweight.LightweightProperty ;


namespace Bentley.RalmeNo.GeometryModel.EC
{
//*******************************************************************************
// ECProfileCurveToElementRuleBinder
//*******************************************************************************
public class ECProfileCurveToElementRuleBinder
  {
  #region Class
  static private ModelLightweightClass m_class = null ;
  private const string CLASS_ProfileCurveToElementRule    = "ProfileCurveToElementRule" ;
  private const string PROP_ProfileCurveToElementRule_SolutionSelection   = "SolutionSelection" ;
  private const string PROP_ProfileCurveToElementRule_Truncate            = "Truncate" ;
  private const string PROP_ProfileCurveToElementRule_VerticalCurveTypeSelection  = "VerticalCurveTypeSelection" ;

  /// <summary>
  /// SolutionSelection is tagged 1 and VerticalCurveTypeSelection 2; these are the propertyData
  /// values the delegates switch on.
  /// </summary>
  enum PropertyIndex
    {
    SolutionSelection = 1,
    VerticalCurveTypeSelection = 2
    }


  public static ModelLightweightClass Class
    {
    get
      {
      if ( null == m_class )
        {
        ModelLightweightClass lcwBaseElementRange = ECProfileByElementRuleBinder.Class;
        m_class = Bentley.RalmeNo.Objects.ModelLightweightClass.Create<ProfileCurveToElementRule> (CLASS_ProfileCurveToElementRule, lcwBaseElementRange, 
          delegate() 
            { 
            return (ProfileCurveToElementRule.Create()) ;
            }
          ) ;

        LightweightOptionType.ValueDelegate    getDelegate1     = GetOptionDelegate ;
        LightweightOptionType.SetDelegate      setDelegate1     = SetOptionDelegate ;
        // One option type and one get/set pair serve both properties, which are distinguished only
        // by the tag given to each LightweightProperty.
        LightweightOptionType                  optionLwt        = new  LightweightOptionType ( getDelegate1, setDelegate1 ) ;
        LightweightProperty                    lwp              = new  LightweightProperty ( PROP_ProfileCurveToElementRule_SolutionSelection, optionLwt, PropertyIndex.SolutionSelection) ;
        m_class.Add ( lwp );

        // The property named VerticalCurveTypeSelection is backed by the rule's CurveGeometry
        // entry, an OptionEntry over ProfileCurveGeometry.
        lwp              = new  LightweightProperty ( PROP_ProfileCurveToElementRule_VerticalCurveTypeSelection, optionLwt, PropertyIndex.VerticalCurveTypeSelection) ;
        m_class.Add ( lwp );
        }
      return m_class;
      }
    }

  /// <summary>
  /// Tag 1 returns the handle of SolutionSelect, an OptionEntry over the rule's nested
  /// SolutionSelection type; tag 2 returns the handle of CurveGeometry.
  /// </summary>
  public static void GetOptionDelegate(out OptionEntryHandle optionEntryHandle, Object instanceData, Object propertyData
                    , Int32 arrayIndex, IECPropertyValue propValue)
    {
    ProfileCurveToElementRule   lRule = (instanceData as ProfileCurveToElementRule);

    switch ( (PropertyIndex)((int)propertyData) )
      {
      case  PropertyIndex.SolutionSelection:
        {
        OptionEntry<ProfileCurveToElementRule.SolutionSelection>   selEntry = lRule.SolutionSelect ;
        optionEntryHandle = selEntry.OptionEntryHandle ;
        return ;
        }
      case  PropertyIndex.VerticalCurveTypeSelection:
        {
        OptionEntry<ProfileCurveGeometry>   selEntry = lRule.CurveGeometry ;
        optionEntryHandle = selEntry.OptionEntryHandle ;
        return ;
        }
      }
    // Any other tag finds no case in the switch and yields a null handle.
    optionEntryHandle = null ;
    }

  /// <summary>
  /// Wraps the incoming handle in a new OptionEntry of the matching type and assigns it, which
  /// replaces the previous entry; a tag with no case writes nothing.
  /// </summary>
  public static void SetOptionDelegate(Object instanceData, Object propertyData, Int32 arrayIndex
                    , IECPropertyValue propValue, OptionEntryHandle value)
    {
    ProfileCurveToElementRule   lRule = (instanceData as ProfileCurveToElementRule) ;
    switch ((PropertyIndex)((int)propertyData))
      {
      case PropertyIndex.SolutionSelection:               { lRule.SolutionSelect = new  OptionEntry<ProfileCurveToElementRule.SolutionSelection> ( value ) ;   return; }
      case  PropertyIndex.VerticalCurveTypeSelection:     { lRule.CurveGeometry = new  OptionEntry<ProfileCurveGeometry> ( value ) ;   return; }
      }
    }

  #endregion Class

  }  // ECProfileCurveToElementRuleBinder
} ;  // Namespace
