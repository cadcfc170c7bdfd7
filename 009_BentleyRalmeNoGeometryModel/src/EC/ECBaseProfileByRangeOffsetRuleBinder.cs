/*
 * Defines the abstract lightweight EC class for BaseProfileByRangeOffsetRule, derived from the
 * class of ECBaseProfileByProjectingFeaturizedEntityRuleBinder. It carries two option properties
 * that say how the start and end distances are defined. Both go through one LightweightOptionType,
 * whose public get and set delegates switch on each property's int tag to read or replace
 * StartDistanceMethod or EndDistanceMethod on the rule. Class builds the definition on first use
 * and returns the cached object afterwards.
 */
using System ;
using Bentley.ECObjects.Instance ;
using Bentley.ECObjects.Schema ;
using Bentley.ECObjects.Lightweight ;

using Bentley.RalmeNo.Objects ;
using Bentley.RalmeNo.Formatting ;
using Bentley.RalmeNo.LinearGeometry ;

using LwProperty      = Bentley.ECObjects.Lightweight.LightweightProperty ;
using LStartDistance  = Bentley.RalmeNo.Objects.OptionEntry<Bentley.RalmeNo.GeometryModel.DistanceDefinitionMethod> ;



namespace Bentley.RalmeNo.GeometryModel.EC
{
//*******************************************************************************
// ECBaseProfileByRangeOffsetRuleBinder
//*******************************************************************************
public class ECBaseProfileByRangeOffsetRuleBinder
  {
  #region Class
  private const string CLASS_BaseProfileByRangeOffsetRule             = "BaseProfileByRangeOffsetRule" ;
  private const string PROP_BaseProfileByRangeOffsetRule_StartDistanceMethod  = "StartDistanceMethod" ;
  private const string PROP_BaseProfileByRangeOffsetRule_EndDistanceMethod    = "EndDistanceMethod" ;

  /// <summary>
  /// StartDistanceMethod is 0 and EndDistanceMethod follows as 1; these tags are what the delegates
  /// receive as propertyData.
  /// </summary>
  private enum      PropertyIndex
    {
    StartDistanceMethod = 0,     
    EndDistanceMethod,
    } ;

  static private ModelLightweightClass  m_class = null ;

  public static ModelLightweightClass Class
    {
    get
      {
      if ( null == m_class )
        {
        // The parent class is resolved first, and the new class is then derived from it.
        ModelLightweightClass profileByElementRuleClass  = ECBaseProfileByProjectingFeaturizedEntityRuleBinder.Class;
        m_class = Bentley.RalmeNo.Objects.ModelLightweightClass.CreateAbstract<BaseProfileByRangeOffsetRule> ( CLASS_BaseProfileByRangeOffsetRule, profileByElementRuleClass);
        LightweightOptionType.ValueDelegate  getDelegate1 = GetOptionDelegate ;
        LightweightOptionType.SetDelegate    setDelegate1 = SetOptionDelegate ;
        // A single option type serves both properties; the tag given to each LwProperty is the
        // only thing that separates them in the delegates.
        LightweightOptionType              optionLwt    = new LightweightOptionType ( getDelegate1, setDelegate1 ) ;
        LwProperty lwp = new LwProperty ( PROP_BaseProfileByRangeOffsetRule_StartDistanceMethod, optionLwt, PropertyIndex.StartDistanceMethod ) ;
        m_class.Add ( lwp ) ;
        lwp = new LwProperty ( PROP_BaseProfileByRangeOffsetRule_EndDistanceMethod, optionLwt, PropertyIndex.EndDistanceMethod ) ;
        m_class.Add ( lwp ) ;
        }
      return ( m_class );
      }
    }

  /// <summary>
  /// Looks up the rule's distance-method entry by tag and returns its handle, for example tag 0
  /// gives the StartDistanceMethod handle and tag 1 the EndDistanceMethod handle.
  /// </summary>
  public static void GetOptionDelegate(out OptionEntryHandle optionEntryHandle, Object instanceData, Object propertyData
                    , Int32 arrayIndex, IECPropertyValue propValue)
    {
    switch ( (PropertyIndex)((int)propertyData))
      {
      case PropertyIndex.StartDistanceMethod: 
        { 
        // Both entries use the LStartDistance alias, an OptionEntry over DistanceDefinitionMethod,
        // so start and end choose from the same set of options.
        LStartDistance  optionEntry = (instanceData as BaseProfileByRangeOffsetRule).StartDistanceMethod ;
        optionEntryHandle = optionEntry.OptionEntryHandle ; 
        return ; 
        }
      case PropertyIndex.EndDistanceMethod:
        { 
        LStartDistance optionEntry = (instanceData as BaseProfileByRangeOffsetRule).EndDistanceMethod ;
        optionEntryHandle = optionEntry.OptionEntryHandle ; 
        return ; 
        }
      default:               
        break;
      }

    // Tags other than 0 and 1 produce a null handle.
    optionEntryHandle = null;
    }

  /// <summary>
  /// Replaces the whole entry with a new LStartDistance built from the handle instead of changing
  /// the existing entry; unknown tags leave the rule untouched.
  /// </summary>
  public static void SetOptionDelegate(Object instanceData, Object propertyData, Int32 arrayIndex
                    , IECPropertyValue propValue, OptionEntryHandle value)
    {
    switch ((PropertyIndex)((int)propertyData))
      {
      case PropertyIndex.StartDistanceMethod: 
        { 
        (instanceData as BaseProfileByRangeOffsetRule).StartDistanceMethod = new LStartDistance(value);
        return ; 
        }
      case PropertyIndex.EndDistanceMethod:   
        { 
        (instanceData as BaseProfileByRangeOffsetRule).EndDistanceMethod = new LStartDistance(value);
        return ; 
        }
      default:                
        break;
      }
    }
  #endregion Class
  }  // static class ECBaseProfileByRangeOffsetRuleBinder


} ;  // Namespace
