/*
 * Registers the lightweight EC class "LinElemToLinElemVariableOffsetRule", derived from the base
 * linear-element horizontal rule class, with eight properties bound through three kinds of
 * delegates. Six option properties share one option type: offset method, offset side, start and
 * end distance methods, solution selection and geometry type. Spiralized uses an entry-struct type
 * over BoolEntry, and DoNotUseBaseOfInterval uses a plain boolean type. Each delegate pair casts
 * the property data back to PropertyIndex and switches on it to reach the matching member of the
 * rule. The class is built on first access to Class and cached in m_class.
 */
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.XML;
using Bentley.RalmeNo.Geometry;
namespace Bentley.RalmeNo.GeometryModel.EC
{
    ///<summary>
    /// LinElemToLinElemVariableOffsetRule:
    ///</summary>
    public class ECLinElemToLinElemVariableOffsetRuleBinder 
    {

    const string CLASS_LinElemToLinElemVariableOffsetRule = "LinElemToLinElemVariableOffsetRule";
    const string PROP_LinElemToLinElemVariableOffsetRule_OffsetMethod = "OffsetMethod";
    const string PROP_LinElemToLinElemVariableOffsetRule_StartDistanceMethod = "StartDistanceMethod";
    const string PROP_LinElemToLinElemVariableOffsetRule_EndDistanceMethod = "EndDistanceMethod";
    const string PROP_LinElemToLinElemVariableOffsetRule_OffsetSide = "OffsetSide";
    const string PROP_LinElemToLinElemVariableOffsetRule_SolutionSelection = "SolutionSelection";
    const string PROP_LinElemToLinElemVariableOffsetRule_GeometryType = "GeometryType";
    const string PROP_LinElemToLinElemVariableOffsetRule_Spiralized = "Spiralized";
    const string PROP_LinElemToLinElemVariableOffsetRule_DoNotUseBaseOfInterval = "DoNotUseBaseOfInterval";

        /// <summary>
        /// LinElemToLinElemVariableOffsetRule:
        /// </summary>
        private enum PropertyIndex
            {
            /// <summary>
            /// The values 0 to 7 are the property data passed to the delegates, so each must stay
            /// unique.
            /// </summary>
            OffsetMethod = 0,
            StartDistanceMethod = 1,
            EndDistanceMethod = 2,
            OffsetSide = 3,
            SolutionSelection = 4,
            GeometryType = 5,
            Spiralized = 6,
            DoNotUseBaseOfInterval = 7
            };
        
  
        /// <summary>
        /// Gets the ECLightweightClass
        /// </summary>
        static Bentley.RalmeNo.Objects.ModelLightweightClass m_class;
        public static Bentley.RalmeNo.Objects.ModelLightweightClass Class
            {
            get
                {
                if (null == m_class)
                    {
                    // The parent class comes from the base linear-element horizontal rule binder,
                    // and LinElemToLinElemVariableOffsetRule.Create is the instance factory.
                    m_class = Bentley.RalmeNo.Objects.ModelLightweightClass.Create<LinElemToLinElemVariableOffsetRule> (CLASS_LinElemToLinElemVariableOffsetRule, ECBaseLinElemHorizontalRuleBinder.Class, LinElemToLinElemVariableOffsetRule.Create);
                    // This single option type serves all six option properties, and its delegates
                    // separate them only by PropertyIndex.
                    Bentley.RalmeNo.Objects.LightweightOptionType optionType = new Bentley.RalmeNo.Objects.LightweightOptionType (GetOptionDelegate, SetOptionDelegate);
                    Bentley.ECObjects.Lightweight.LightweightProperty prop = new Bentley.ECObjects.Lightweight.LightweightProperty(PROP_LinElemToLinElemVariableOffsetRule_OffsetMethod, optionType, PropertyIndex.OffsetMethod);
                    m_class.Add (prop);
                    // Properties are added in the order OffsetMethod, OffsetSide,
                    // StartDistanceMethod, EndDistanceMethod, SolutionSelection, Spiralized,
                    // DoNotUseBaseOfInterval, GeometryType, which differs from the enum order.
                    prop = new Bentley.ECObjects.Lightweight.LightweightProperty(PROP_LinElemToLinElemVariableOffsetRule_OffsetSide, optionType, PropertyIndex.OffsetSide);
                    m_class.Add (prop);

                    prop = new Bentley.ECObjects.Lightweight.LightweightProperty(PROP_LinElemToLinElemVariableOffsetRule_StartDistanceMethod, optionType, PropertyIndex.StartDistanceMethod);
                    m_class.Add (prop);

                    prop = new Bentley.ECObjects.Lightweight.LightweightProperty(PROP_LinElemToLinElemVariableOffsetRule_EndDistanceMethod, optionType, PropertyIndex.EndDistanceMethod);
                    m_class.Add (prop);

                    prop = new Bentley.ECObjects.Lightweight.LightweightProperty(PROP_LinElemToLinElemVariableOffsetRule_SolutionSelection, optionType, PropertyIndex.SolutionSelection);
                    m_class.Add (prop);
                    // Spiralized goes through a BoolEntry struct type, so its delegates exchange
                    // BoolEntry values rather than bare booleans.
                    Bentley.RalmeNo.Formatting.LightweightEntryStructType<Bentley.RalmeNo.Objects.BoolEntry> LSType = new Bentley.RalmeNo.Formatting.LightweightEntryStructType<Bentley.RalmeNo.Objects.BoolEntry>(GetBoolDelegate, SetBoolDelegate);
                    prop = new Bentley.ECObjects.Lightweight.LightweightProperty(PROP_LinElemToLinElemVariableOffsetRule_Spiralized, LSType, PropertyIndex.Spiralized);

                    m_class.Add (prop);
                    // DoNotUseBaseOfInterval, by contrast, is a plain boolean read and written
                    // directly on the rule.
                    Bentley.ECObjects.Lightweight.LightweightBooleanType booleanType = new Bentley.ECObjects.Lightweight.LightweightBooleanType(GetBooleanDelegate, SetBooleanDelegate);
                 
                    prop = new Bentley.ECObjects.Lightweight.LightweightProperty(PROP_LinElemToLinElemVariableOffsetRule_DoNotUseBaseOfInterval, booleanType ,  PropertyIndex.DoNotUseBaseOfInterval);

                    m_class.Add (prop);
                    // GeometryType is added last but uses the same shared option type as the other
                    // option properties.
                    prop = new Bentley.ECObjects.Lightweight.LightweightProperty(PROP_LinElemToLinElemVariableOffsetRule_GeometryType, optionType, PropertyIndex.GeometryType);
                    m_class.Add (prop);
                    }
                return m_class;
                }
            }
        
        
        
        /////////////////////////////////////////////////////////////////////////////////
        public static void GetOptionDelegate (out Bentley.RalmeNo.Objects.OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propValue)
            {
            PropertyIndex id = (PropertyIndex)propertyData;
            // Each case reads the OptionEntry of its enum type from the rule and hands out only
            // its handle.
            switch (id)
                {
                case PropertyIndex.OffsetMethod:
                    {
                    Bentley.RalmeNo.Objects.OptionEntry <OffsetDefinitionMethod> optionEntry = (instanceData as LinElemToLinElemVariableOffsetRule).OffsetMethod;
                    optionEntryHandle = optionEntry.OptionEntryHandle;
                    break;
                    }
            
                // The OffsetSide property is backed by the rule's UnsignedOffsetSide member.
                case PropertyIndex.OffsetSide:
                    {
                    Bentley.RalmeNo.Objects.OptionEntry <OffsetSide> optionEntry = (instanceData as LinElemToLinElemVariableOffsetRule).UnsignedOffsetSide;
                    optionEntryHandle = optionEntry.OptionEntryHandle;
                    break;
                    }
                case PropertyIndex.StartDistanceMethod:
                    {
                    Bentley.RalmeNo.Objects.OptionEntry <DistanceDefinitionMethod> optionEntry = (instanceData as LinElemToLinElemVariableOffsetRule).StartDistanceMethod;
                    optionEntryHandle = optionEntry.OptionEntryHandle;
                    break;
                    }
                case PropertyIndex.EndDistanceMethod:
                    {
                    Bentley.RalmeNo.Objects.OptionEntry <DistanceDefinitionMethod> optionEntry = (instanceData as LinElemToLinElemVariableOffsetRule).EndDistanceMethod;
                    optionEntryHandle = optionEntry.OptionEntryHandle;
                    break;
                    }
                    // SolutionSelection is an entry typed over ReverseSolution.
                    case PropertyIndex.SolutionSelection:
                  {
                    Bentley.RalmeNo.Objects.OptionEntry <ReverseSolution> optionEntry = (instanceData as LinElemToLinElemVariableOffsetRule).SolutionSelection;
                    optionEntryHandle = optionEntry.OptionEntryHandle;
                    break;
                    }
                case PropertyIndex.GeometryType:
                    {
                    Bentley.RalmeNo.Objects.OptionEntry<OffsetGeometryType> optionEntry = (instanceData as LinElemToLinElemVariableOffsetRule).GeometryType;
                    optionEntryHandle = optionEntry.OptionEntryHandle;
                    break;
                    }
                 // Indexes with no option member, such as Spiralized or DoNotUseBaseOfInterval,
                 // yield a null handle.
                 default:
                    optionEntryHandle = null;
                    break;
                    }
            }
        ////////////////////////////////////////////////////////////////////////////////////////
        public static void SetOptionDelegate (object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propValue, Bentley.RalmeNo.Objects.OptionEntryHandle value)
            {
            PropertyIndex id = (PropertyIndex)propertyData;
            // Each case builds a new OptionEntry of the member's enum type around the handle; for
            // example, GeometryType becomes new OptionEntry<OffsetGeometryType>(value). Unmatched
            // indexes leave the rule unchanged.
            switch (id)
                {
                case PropertyIndex.OffsetMethod:
                    
                    (instanceData as LinElemToLinElemVariableOffsetRule).OffsetMethod = new Bentley.RalmeNo.Objects.OptionEntry <OffsetDefinitionMethod> (value);
                    break;
            
                // As in the getter, OffsetSide writes to UnsignedOffsetSide.
                case PropertyIndex.OffsetSide:
                    (instanceData as LinElemToLinElemVariableOffsetRule).UnsignedOffsetSide = new Bentley.RalmeNo.Objects.OptionEntry <OffsetSide> (value);
                    break;
                
                    case PropertyIndex.StartDistanceMethod:

                    (instanceData as LinElemToLinElemVariableOffsetRule).StartDistanceMethod = new Bentley.RalmeNo.Objects.OptionEntry <DistanceDefinitionMethod> (value);
                    break;
                case PropertyIndex.EndDistanceMethod:
                    (instanceData as LinElemToLinElemVariableOffsetRule).EndDistanceMethod = new Bentley.RalmeNo.Objects.OptionEntry <DistanceDefinitionMethod> (value);
                    break;
                 case PropertyIndex.SolutionSelection:
                     (instanceData as LinElemToLinElemVariableOffsetRule).SolutionSelection = new Bentley.RalmeNo.Objects.OptionEntry <ReverseSolution> (value);
                    break;
                 case PropertyIndex.GeometryType:
                    (instanceData as LinElemToLinElemVariableOffsetRule).GeometryType =new Bentley.RalmeNo.Objects.OptionEntry<OffsetGeometryType>(value);
                    break;
                         }
            }
           
        private static void GetBoolDelegate(out Bentley.RalmeNo.Objects.BoolEntry entry, object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propValue)
           {
           PropertyIndex id = (PropertyIndex)propertyData;
           // instanceData is cast once before the switch and is expected to be a
           // LinElemToLinElemVariableOffsetRule.
           LinElemToLinElemVariableOffsetRule rule = (instanceData as LinElemToLinElemVariableOffsetRule);
           switch (id)
              {
               case PropertyIndex.Spiralized:
                  // Returns the rule's Spiralized entry as it stands.
                  entry = rule.Spiralized;
                  break;
               default:
                  // Any other index gets a new BoolEntry holding false.
                  entry = new Bentley.RalmeNo.Objects.BoolEntry(false);
                  break;
              }
           }

        private static void SetBoolDelegate(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propValue, Bentley.RalmeNo.Objects.BoolEntry value)
           {
           PropertyIndex id = (PropertyIndex)propertyData;
           LinElemToLinElemVariableOffsetRule rule = instanceData as LinElemToLinElemVariableOffsetRule;
           switch (id)
              {
               case PropertyIndex.Spiralized:
                  // Only the Value of the incoming entry is copied into the rule's Spiralized
                  // entry; other indexes are ignored.
                  rule.Spiralized.Value = value.Value;
                  break;
              }
           }

        private static bool GetBooleanDelegate(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propValue)
           {
           PropertyIndex id = (PropertyIndex)propertyData;
           LinElemToLinElemVariableOffsetRule rule = (instanceData as LinElemToLinElemVariableOffsetRule);
           switch (id)
              {
               case PropertyIndex.DoNotUseBaseOfInterval:
                  // Only DoNotUseBaseOfInterval is read, and any other index returns false.
                  return rule.DoNotUseBaseOfInterval;
              }
           return false;
           }

        private static void SetBooleanDelegate(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propValue, bool value)
           {
           PropertyIndex id = (PropertyIndex)propertyData;
           LinElemToLinElemVariableOffsetRule rule = instanceData as LinElemToLinElemVariableOffsetRule;
           switch (id)
              {
               // Writes for any other index are ignored.
               case PropertyIndex.DoNotUseBaseOfInterval:
                  rule.DoNotUseBaseOfInterval = value;
                  break;
              }
           }
        ////////////////////////////////////////////////////////////////////////////////////////
    }
}
