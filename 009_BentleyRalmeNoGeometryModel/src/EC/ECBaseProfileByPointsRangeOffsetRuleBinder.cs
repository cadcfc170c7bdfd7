/*
 * Publishes the abstract lightweight EC class for BaseProfileByPointsRangeOffsetRule, derived from
 * the class of ECBaseProfileByRangeOffsetRuleBinder, and adds two option-valued properties to it.
 * Both properties share one LightweightOptionType. Its get and set delegates receive the
 * property's PropertyIndex value as propertyData and switch on it to read or replace the matching
 * OptionEntry on the rule instance. The class is built on the first access of Class and cached
 * afterwards.
 */
using System ;
using Bentley.ECObjects.Instance ;
using Bentley.ECObjects.Schema ;
using Bentley.ECObjects.Lightweight ;

using Bentley.RalmeNo.Objects ;
using Bentley.RalmeNo.Formatting ;
using Bentley.RalmeNo.LinearGeometry ;

using LwProperty      = Bentley.ECObjects.Lightweight.LightweightProperty ;


namespace Bentley.RalmeNo.GeometryModel.EC
{
//*******************************************************************************
// ECBaseProfileByPointsRangeOffsetRuleBinder
//*******************************************************************************
public class  ECBaseProfileByPointsRangeOffsetRuleBinder
  {
  #region Class
  private const string CLASS_BaseProfileByPointsRangeOffsetRule              = "BaseProfileByPointsRangeOffsetRule" ;
  private const string PROP_BaseProfileByPointsRangeOffsetRule_PointSelectionOnElement  = "PointSelectionOnElement" ;
  private const string PROP_BaseProfileByPointsRangeOffsetRule_ProfileAdjustment        = "ProfileAdjustment" ;

  /// <summary>
  /// These values are the propertyData tags registered with each property and handed back to the
  /// delegates: PointSelectionOnElement is 4 and ProfileAdjustment follows as 5. They must stay
  /// distinct, since one option type serves both properties and the tag alone decides which field
  /// is read or written.
  /// </summary>
  private enum PropertyIndex : int
    {
    PointSelectionOnElement = 4,
    ProfileAdjustment       = PointSelectionOnElement + 1
    } ;

  static private ModelLightweightClass  m_class = null ;

  public static ModelLightweightClass Class
    {
    get
      {
      if ( null == m_class )
        {
        // The parent class is fetched first so that it, and through it its own ancestors, exists
        // before this class is derived from it.
        ModelLightweightClass profileByElementRuleClass = ECBaseProfileByRangeOffsetRuleBinder.Class ;
        m_class = Bentley.RalmeNo.Objects.ModelLightweightClass.CreateAbstract<BaseProfileByPointsRangeOffsetRule> ( CLASS_BaseProfileByPointsRangeOffsetRule, profileByElementRuleClass);
        LightweightOptionType.ValueDelegate  getDelegate1 = GetOptionDelegate ;
        LightweightOptionType.SetDelegate    setDelegate1 = SetOptionDelegate ;
        // One option type with one get/set pair is shared by both properties; the delegates tell
        // them apart by the tag passed as the third LightweightProperty argument.
        LightweightOptionType                optionLwt = new  LightweightOptionType ( getDelegate1, setDelegate1 ) ;
        LightweightProperty                  lwp ;

        lwp                             = new LightweightProperty ( PROP_BaseProfileByPointsRangeOffsetRule_PointSelectionOnElement, optionLwt, PropertyIndex.PointSelectionOnElement ) ;
        m_class.Add ( lwp ) ;
        lwp                             = new LightweightProperty ( PROP_BaseProfileByPointsRangeOffsetRule_ProfileAdjustment, optionLwt, PropertyIndex.ProfileAdjustment ) ;
        m_class.Add ( lwp ) ;
        }
      return ( m_class );
      }
    }

 /// <summary>
 /// Reads an option property. It casts instanceData to the rule, picks the OptionEntry by the tag
 /// and hands out its OptionEntryHandle: a tag of 5 gives the ProfileAdjustmentOption handle, a tag
 /// of 4 the ElementPointSelectionOption handle.
 /// </summary>
 private static void GetOptionDelegate(out OptionEntryHandle optionEntryHandle, Object instanceData, Object propertyData
                    , Int32 arrayIndex, IECPropertyValue propVal)
    {
    BaseProfileByPointsRangeOffsetRule stylesData = instanceData as BaseProfileByPointsRangeOffsetRule;

    // propertyData arrives boxed as an int, so it is unboxed to int before being converted to
    // PropertyIndex.
    switch ((PropertyIndex)((int)propertyData))
      {
      case PropertyIndex.ProfileAdjustment:      { OptionEntry<ProfileAdjustment> optionEntry = stylesData.ProfileAdjustmentOption; optionEntryHandle = optionEntry.OptionEntryHandle; return; }
      case PropertyIndex.PointSelectionOnElement:      { OptionEntry<PointSelectionOption> optionEntry = stylesData.ElementPointSelectionOption; optionEntryHandle = optionEntry.OptionEntryHandle; return; }
      default:
        break;
      }

    // Any tag other than the two registered ones yields a null handle, and the out parameter still
    // has to be assigned before returning.
    optionEntryHandle = null;
    }

  /// <summary>
  /// Writes an option property by wrapping the incoming handle in a new OptionEntry of the matching
  /// type and assigning it to the rule, which replaces the previous entry rather than changing it
  /// in place. An unknown tag falls through and leaves the rule unchanged.
  /// </summary>
  private static void SetOptionDelegate(Object instanceData, Object propertyData, Int32 arrayIndex
                    , IECPropertyValue propVal, OptionEntryHandle value)
    {
    BaseProfileByPointsRangeOffsetRule stylesData = instanceData as BaseProfileByPointsRangeOffsetRule;

    switch ((PropertyIndex)((int)propertyData))
      {
      case PropertyIndex.ProfileAdjustment:      { stylesData.ProfileAdjustmentOption = new OptionEntry<ProfileAdjustment>(value); return; }
      case PropertyIndex.PointSelectionOnElement:      { stylesData.ElementPointSelectionOption = new OptionEntry<PointSelectionOption>(value); return; }
      default:
        break;
      }
    }
  #endregion Class
  }

} ;  // Namespace
