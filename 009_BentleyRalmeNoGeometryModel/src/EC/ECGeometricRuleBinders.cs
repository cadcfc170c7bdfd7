/*
 * Connects geometric rule types to lightweight EC classes, so EC code can create rule instances
 * and read or write their enumerated options. Each binder builds its class on the first read of
 * its static Class getter and names its parent through another binder's Class getter, so that
 * first read also builds any parent not yet built. Option properties share one
 * LightweightOptionType per binder. Its get and set delegates receive the registered PropertyIndex
 * back as propertyData and switch on it to reach the matching OptionEntry on the rule instance.
 * One binder instead installs object-holder delegates that route a named relationship to a holder
 * field on the entry.
 */
using System.IO;

using Bentley.RalmeNo.Objects;

using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;

using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    //==============================================================================
    public class ECDTMEntityByClippedDTMEntityRuleBinder
        {
        /// <summary>
        /// Public, so other code can refer to the EC class by name. The same string is passed to
        /// Create as the class name.
        /// </summary>
        public const string CLASS_DTMEntityToClippedDTMEntityRule = "DTMEntityByClippedDTMEntityRule";
        
        private const string PROP_DTMEntityToClippedDTMEntityRule_VerticalOffset = "VerticalOffset";
        private const string PROP_DTMEntityToClippedDTMEntityRule_ClippingMethod = "ClippingMethod";

        /// <summary>
        /// Each value is handed to a LightweightProperty as its property data and comes back as
        /// propertyData in the delegates below. Values only need to be distinct within this binder,
        /// because the properties registered here are paired with this binder's own delegates.
        /// </summary>
        enum PropertyIndex
            {
            ClippingMethod = 0,
            VerticalOffset = 1,
            }

        /// <summary>
        /// Stays null until Class is first read. From then on it holds the one class object this
        /// binder returns.
        /// </summary>
        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
            {
            get
                {
                if (null == m_class)
                    {
                    // Create receives the EC class name, the parent class and the factory for new
                    // rule instances. Reading ECDTMEntitySourceRuleBinder.Class here builds that
                    // parent first if it has not been built yet.
                    m_class = ModelLightweightClass.Create<DTMEntityByClippedDTMEntityRule> (CLASS_DTMEntityToClippedDTMEntityRule, ECDTMEntitySourceRuleBinder.Class,
                        DTMEntityByClippedDTMEntityRule.Create);

                    // One option type carries both delegates. Every option property added to this
                    // class shares it, and the properties are told apart only by the PropertyIndex
                    // passed as the third argument.
                    LightweightOptionType optionType = new LightweightOptionType (GetOptionDelegate, SetOptionDelegate);
                    // Only ClippingMethod is added, so from this class the delegates receive only
                    // PropertyIndex.ClippingMethod.
                    m_class.Add (new LightweightProperty (PROP_DTMEntityToClippedDTMEntityRule_ClippingMethod, optionType, PropertyIndex.ClippingMethod));

                    }
                // Later reads skip the block above and return the cached object, so the property
                // is added to it once.
                return m_class;
                }
            }
       
        /// <summary>
        /// Reads the current option handle. propertyData is unboxed to PropertyIndex; for
        /// ClippingMethod the handle comes from the rule's ClippingMethod entry. instanceData must
        /// be a DTMEntityByClippedDTMEntityRule, because the result of the as-cast is used
        /// directly. arrayIndex and propValue play no part.
        /// </summary>
        public static void GetOptionDelegate (out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue)
            {
            PropertyIndex index = (PropertyIndex)propertyData;

            switch (index)
                {
                case PropertyIndex.ClippingMethod:
                    {
                    OptionEntry<Bentley.TerrainModelNET.DTMClippingMethod> option = (instanceData as DTMEntityByClippedDTMEntityRule).ClippingMethod;
                    optionEntryHandle = option.OptionEntryHandle;
                    return;
                    }
                }

            // Reached only for an index without a case. The out parameter must still be assigned
            // on every path, so such callers receive a null handle.
            optionEntryHandle = null;
            }
     
        /// <summary>
        /// Writes an option by wrapping the incoming handle in a new OptionEntry and assigning it
        /// to the rule's ClippingMethod. Any other index leaves the instance unchanged.
        /// </summary>
        public static void SetOptionDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue, OptionEntryHandle value)
            {
            if(PropertyIndex.ClippingMethod == (PropertyIndex)propertyData)
                (instanceData as DTMEntityByClippedDTMEntityRule).ClippingMethod = new OptionEntry<Bentley.TerrainModelNET.DTMClippingMethod> (value);
            }
        }
    //==============================================================================
    public class ECBaseGeometricRuleBinder
        {
        private const string CLASS_BaseGeometricRule = "BaseGeometricRule";

        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
            {
            get
                {
                if (null == m_class)
                    {
                    // CreateAbstract receives no factory delegate, unlike every Create call in
                    // this file, so no rule instances come from this class directly. Its parent is
                    // ECBaseConstrainedPointOwnerRuleBinder.Class, built on demand by that read.
                    m_class = ModelLightweightClass.CreateAbstract<BaseGeometricRule> (CLASS_BaseGeometricRule, ECBaseConstrainedPointOwnerRuleBinder.Class);
                    }
                return m_class;
                }
            }
        }
    //==============================================================================
    public class ECComplexLinElemToLinearEntity2dRuleBinder
        {
        private const string CLASS_ComplexLinElemToLinearEntity2dRule = "ComplexLinElemToLinearEntity2dRule";

        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
            {
            get
                {
                if (null == m_class)
                    {
                    // The parent comes from ECBaseLinElemHorizontalRuleBinder. This binder adds no
                    // properties or delegates of its own, so the class carries only what the
                    // parent and Create supply.
                    m_class = ModelLightweightClass.Create<ComplexLinElemToLinearEntity2dRule> (CLASS_ComplexLinElemToLinearEntity2dRule, ECBaseLinElemHorizontalRuleBinder.Class, 
                        ComplexLinElemToLinearEntity2dRule.Create);
                    }
                return m_class;
                }
            }
        }
    //==============================================================================
    public class ECComplexLinElemToLinearEntity2dRuleEntryBinder
        {
        private const string CLASS_ComplexLinElemToLinearEntity2dRuleEntry = "ComplexLinElemToLinearEntity2dRuleEntry";

        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
            {
            get
                {
                if (null == m_class)
                    {
                    // The parent is ECComplexRuleEntryBinder.Class, read here so it exists before
                    // this entry class is built.
                    m_class = ModelLightweightClass.Create<ComplexLinElemToLinearEntity2dRuleEntry> (CLASS_ComplexLinElemToLinearEntity2dRuleEntry, ECComplexRuleEntryBinder.Class,
                        ComplexLinElemToLinearEntity2dRuleEntry.Create);
                    // Installs the pair that maps relationships to holder fields on an entry. The
                    // setter comes first and the getter second, the reverse of the declaration
                    // order below.
                    m_class.SetObjectHolderDelegates (SetObjectHolder, GetObjectHolder);
                    }
                return m_class;
                }
            }
        
        /// <summary>
        /// Returns the entry's ProfileHolder when the relationship class name equals the
        /// ProfileEntity relationship name exactly; the comparison is ordinary case-sensitive
        /// string equality. For any other relationship it returns holder, which is still null.
        /// instance must be a ComplexLinElemToLinearEntity2dRuleEntry, because the direct cast
        /// throws otherwise.
        /// </summary>
        private static IObjectHolder GetObjectHolder (object instance, DirectedRelationship relation)
            {
            IObjectHolder holder = null;

            if (relation.RelationshipClass.Name == "ComplexLinElemToLinearEntity2dRuleEntry__ProfileEntity")
                return ((ComplexLinElemToLinearEntity2dRuleEntry)instance).ProfileHolder;

            return holder;
            }
        
        /// <summary>
        /// Counterpart of GetObjectHolder. For the same relationship name it stores the given
        /// holder as the entry's ProfileHolder, replacing the previous one. For any other name it
        /// does nothing, so that holder is not kept anywhere.
        /// </summary>
        private static void SetObjectHolder (object instance, DirectedRelationship relation, IObjectHolder holder)
            {
            if (relation.RelationshipClass.Name == "ComplexLinElemToLinearEntity2dRuleEntry__ProfileEntity")
                ((ComplexLinElemToLinearEntity2dRuleEntry)instance).ProfileHolder = holder;
            }
        }
    //==============================================================================
    public class ECBulletArcRuleBinder
        {
        private const string CLASS_BulletArcRule = "BulletArcRule";

        private const string PROP_BulletArcRule_FloatingElement = "FloatingElement";

        /// <summary>
        /// FloatingElement is 1 here, while same-named indices in other binders use other values.
        /// This causes no clash, because each binder's delegates only receive values registered
        /// through that binder.
        /// </summary>
        enum PropertyIndex
            {
            FloatingElement = 1,
            }

        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
            {
            get
                {
                if (null == m_class)
                    {
                    // The parent is ECComplexTransitionRuleBinder.Class, built by this read if
                    // needed.
                    m_class = ModelLightweightClass.Create<BulletArcRule> (CLASS_BulletArcRule, ECComplexTransitionRuleBinder.Class,
                        BulletArcRule.Create);

                    LightweightOptionType optionType = new LightweightOptionType (GetOptionDelegate, SetOptionDelegate);
                    // Registers the FloatingElement property with index 1. This is the only option
                    // these delegates serve for this class.
                    m_class.Add (new LightweightProperty (PROP_BulletArcRule_FloatingElement, optionType, PropertyIndex.FloatingElement));
                    }
                return m_class;
                }
            }

        /// <summary>
        /// For FloatingElement, returns the handle held in the rule's FloatElement entry. The EC
        /// property name FloatingElement and the member FloatElement refer to the same option. Any
        /// other index yields a null handle.
        /// </summary>
        public static void GetOptionDelegate (out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue)
            {
            PropertyIndex index = (PropertyIndex)propertyData;

            switch (index)
                {
                case PropertyIndex.FloatingElement:
                    {
                    OptionEntry<FloatingElement> option = (instanceData as BulletArcRule).FloatElement;
                    optionEntryHandle = option.OptionEntryHandle;
                    return;
                    }
                }

            optionEntryHandle = null;
            }

        /// <summary>
        /// Replaces the rule's FloatElement with a new OptionEntry built from the handle when the
        /// index is FloatingElement. Any other index is ignored.
        /// </summary>
        public static void SetOptionDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue, OptionEntryHandle value)
            {
            if(PropertyIndex.FloatingElement == (PropertyIndex)propertyData)
                (instanceData as BulletArcRule).FloatElement = new OptionEntry<FloatingElement> (value);
            }
        }
    //==============================================================================
    public class ECChamferRuleBinder
        {
        private const string CLASS_ChamferRule = "ChamferRule";
        
        private const string PROP_ChamferRule_ChamferType = "ChamferType";
        private const string PROP_ChamferRule_ChamferMethod = "ChamferMethod";
        private const string PROP_ChamferRule_ChamferSector = "ChamferSector";

        /// <summary>
        /// Three option indices, 2 to 4. Each enum name matches its EC property name, but not
        /// always the rule member it maps to.
        /// </summary>
        enum PropertyIndex
            {
            ChamferType = 2,
            ChamferMethod = 3,
            ChamferSector = 4,
            }

        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
            {
            get
                {
                if (null == m_class)
                    {
                    m_class = ModelLightweightClass.Create<ChamferRule> (CLASS_ChamferRule, ECTransitionRuleBinder.Class,
                        ChamferRule.Create);

                    LightweightOptionType optionType = new LightweightOptionType (GetOptionDelegate, SetOptionDelegate);
                    // Properties are added in the order Type, Sector, Method, which is not the
                    // enum order. The delegates dispatch on the index value, not on position, so
                    // this order does not change which member is read or written.
                    m_class.Add (new LightweightProperty (PROP_ChamferRule_ChamferType, optionType, PropertyIndex.ChamferType));
                    m_class.Add (new LightweightProperty (PROP_ChamferRule_ChamferSector, optionType, PropertyIndex.ChamferSector));
                    m_class.Add (new LightweightProperty (PROP_ChamferRule_ChamferMethod, optionType, PropertyIndex.ChamferMethod));
                    }
                return m_class;
                }
            }
        
        /// <summary>
        /// Maps each index to a rule member: ChamferType to TransitionType, ChamferMethod to
        /// ChamferMetod and ChamferSector to ChamferSector. For example, the ChamferSector property
        /// was registered with index 4. It arrives as propertyData 4, matches case ChamferSector,
        /// and the handle of the rule's ChamferSector entry is returned.
        /// </summary>
        public static void GetOptionDelegate (out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue)
            {
            PropertyIndex index = (PropertyIndex)propertyData;

            switch (index)
                {
                case PropertyIndex.ChamferType:
                    {
                    OptionEntry<ChamferRule.ChamferType> option = (instanceData as ChamferRule).TransitionType;
                    optionEntryHandle = option.OptionEntryHandle;
                    return;
                    }
                case PropertyIndex.ChamferMethod:
                    {
                    OptionEntry<ChamferRule.ChamferMethod> option = (instanceData as ChamferRule).ChamferMetod;
                    optionEntryHandle = option.OptionEntryHandle;
                    return;
                    }
                case PropertyIndex.ChamferSector:
                    {
                    OptionEntry<TransitionSector> option = (instanceData as ChamferRule).ChamferSector;
                    optionEntryHandle = option.OptionEntryHandle;
                    return;
                    }
                }

            // Only an index outside 2 to 4 reaches this line, and it yields a null handle.
            optionEntryHandle = null;
            }
        
        /// <summary>
        /// Uses the same index-to-member mapping as the getter. Each case replaces the member with
        /// a new OptionEntry of that member's option type built from the handle. An unmatched index
        /// falls through the switch and changes nothing.
        /// </summary>
        public static void SetOptionDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue, OptionEntryHandle value)
            {
            PropertyIndex index = (PropertyIndex)propertyData;

            switch (index)
                {
                case PropertyIndex.ChamferType:
                    (instanceData as ChamferRule).TransitionType = new OptionEntry<ChamferRule.ChamferType > (value);
                    break;
                case PropertyIndex.ChamferMethod:
                    (instanceData as ChamferRule).ChamferMetod = new OptionEntry<ChamferRule.ChamferMethod> (value);
                    break;
                case PropertyIndex.ChamferSector:
                    (instanceData as ChamferRule).ChamferSector = new OptionEntry<TransitionSector> (value);
                    break;
                }
            }
        }
    //==============================================================================
    public class ECLineBetweenElementsRuleBinder
        {
        private const string CLASS_LineBetweenElementsRule = "LineBetweenElementsRule";

        private const string PROP_LineBetweenElementsRule_SolutionSelection = "SolutionSelection";
        private const string PROP_LineBetweenElementsRule_FloatingElement = "FloatingElement";

        enum PropertyIndex
            {
            SolutionSelection = 1,
            FloatingElement = 2,
            }

        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
            {
            get
                {
                if (null == m_class)
                    {
                    // The parent is ECTransitionRuleBinder.Class, the same parent used by the
                    // chamfer and spiral binders in this file.
                    m_class = ModelLightweightClass.Create<LineBetweenElementsRule> (CLASS_LineBetweenElementsRule, ECTransitionRuleBinder.Class,
                        LineBetweenElementsRule.Create);
                    LightweightOptionType optionType = new LightweightOptionType (GetOptionDelegate, SetOptionDelegate);
                    // SolutionSelection gets index 1 and FloatingElement index 2. Both share the
                    // single option type created above.
                    m_class.Add (new LightweightProperty (PROP_LineBetweenElementsRule_SolutionSelection, optionType, PropertyIndex.SolutionSelection));
                    m_class.Add (new LightweightProperty (PROP_LineBetweenElementsRule_FloatingElement, optionType, PropertyIndex.FloatingElement));
                    }
                return m_class;
                }
            }
        
        /// <summary>
        /// SolutionSelection is read as an ArcArcTransitionSolution option. FloatingElement here
        /// uses the type nested in LTLFromCurveToCurveConstructor, not the FloatingElement type
        /// used by the bullet arc binder. Any other index yields a null handle.
        /// </summary>
        public static void GetOptionDelegate (out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue)
            {
            PropertyIndex index = (PropertyIndex)propertyData;

            switch (index)
                {
                case PropertyIndex.SolutionSelection:
                    {
                    OptionEntry<ArcArcTransitionSolution> option = (instanceData as LineBetweenElementsRule).SolutionSelection;
                    optionEntryHandle = option.OptionEntryHandle;
                    return;
                    }
                case PropertyIndex.FloatingElement:
                    {
                    OptionEntry<LTLFromCurveToCurveConstructor.FloatingElement> option = (instanceData as LineBetweenElementsRule).FloatingElement;
                    optionEntryHandle = option.OptionEntryHandle;
                    return;
                    }
                }

            optionEntryHandle = null;
            }
      
        /// <summary>
        /// Rebuilds the selected member from the handle, using the same option type the getter
        /// reads for that index, so a value written here is read back through the same member.
        /// </summary>
        public static void SetOptionDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue, OptionEntryHandle value)
            {
            PropertyIndex index = (PropertyIndex)propertyData;

            switch (index)
                {
                case PropertyIndex.SolutionSelection:
                    (instanceData as LineBetweenElementsRule).SolutionSelection = new OptionEntry<ArcArcTransitionSolution> (value);
                    break;
                case PropertyIndex.FloatingElement:
                    (instanceData as LineBetweenElementsRule).FloatingElement = new OptionEntry<LTLFromCurveToCurveConstructor.FloatingElement> (value);
                    break;
                }
            }
        }
    //==============================================================================
    public class ECLineFromElementRuleBinder
        {
        private const string CLASS_LineFromElementRule = "LineFromElementRule";

        private const string PROP_LineFromElementRule_BackTransitionDefinitionMethod = "BackTransitionDefinitionMethod";
        private const string PROP_LineFromElementRule_SolutionSelection = "SolutionSelection";

        enum PropertyIndex
            {
            BackTransitionDefinitionMethod = 1,
            SolutionSelection = 2,
            }

        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
            {
            get
                {
                if (null == m_class)
                    {
                    // The parent is ECBackElementRuleBinder.Class, built by this read if needed.
                    m_class = ModelLightweightClass.Create<LineFromElementRule> (CLASS_LineFromElementRule, ECBackElementRuleBinder.Class,
                        LineFromElementRule.Create);
                    LightweightOptionType optionType = new LightweightOptionType (GetOptionDelegate, SetOptionDelegate);
                    // BackTransitionDefinitionMethod gets index 1 and SolutionSelection index 2.
                    m_class.Add (new LightweightProperty (PROP_LineFromElementRule_BackTransitionDefinitionMethod, optionType, PropertyIndex.BackTransitionDefinitionMethod));
                    m_class.Add (new LightweightProperty (PROP_LineFromElementRule_SolutionSelection, optionType, PropertyIndex.SolutionSelection));
                    }
                return m_class;
                }
            }
       
        /// <summary>
        /// BackTransitionDefinitionMethod maps to the member of the same name, typed by
        /// TransitionDefinitionMethod. The SolutionSelection property maps to the member
        /// SolutionSelect, whose type is the SolutionSelection type nested in LineFromElementRule.
        /// Any other index yields a null handle.
        /// </summary>
        public static void GetOptionDelegate (out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue)
            {
            PropertyIndex index = (PropertyIndex)propertyData;

            switch (index)
                {
                case PropertyIndex.BackTransitionDefinitionMethod:
                    {
                    OptionEntry<TransitionDefinitionMethod> option = (instanceData as LineFromElementRule).BackTransitionDefinitionMethod;
                    optionEntryHandle = option.OptionEntryHandle;
                    return;
                    }
                case PropertyIndex.SolutionSelection:
                    {
                    OptionEntry<LineFromElementRule.SolutionSelection> option = (instanceData as LineFromElementRule).SolutionSelect;
                    optionEntryHandle = option.OptionEntryHandle;
                    return;
                    }
                }

            optionEntryHandle = null;
            }
        
        /// <summary>
        /// Writes through the same two members as the getter, each time wrapping the handle in a
        /// new OptionEntry. An unmatched index leaves the rule unchanged.
        /// </summary>
        public static void SetOptionDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue, OptionEntryHandle value)
            {
            PropertyIndex index = (PropertyIndex)propertyData;

            switch (index)
                {
                case PropertyIndex.BackTransitionDefinitionMethod:
                    (instanceData as LineFromElementRule).BackTransitionDefinitionMethod = new OptionEntry<TransitionDefinitionMethod>(value);
                    break;
                case PropertyIndex.SolutionSelection:
                    (instanceData as LineFromElementRule).SolutionSelect = new OptionEntry<LineFromElementRule.SolutionSelection> (value);
                    break;
                }
            }

        }
    //==============================================================================
    public class ECReverseTransitionRuleBinder
        {

        private const string CLASS_ReverseTransitionRule = "ReverseTransitionRule";

        private const string PROP_ReverseTransitionRule_DirectionValue = "DirectionValue";
        private const string PROP_ReverseTransitionRule_TransitionType = "TransitionType";
        private const string PROP_ReverseTransitionRule_LoopOption = "LoopOption";

        /// <summary>
        /// The values are 1, 2 and 5. The gap has no effect, because dispatch compares exact values
        /// and only these three are registered.
        /// </summary>
        enum PropertyIndex
            {
            DirectionValue = 1,
            TransitionType = 2,
            LoopOption = 5,
            }

        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
            {
            get
                {
                if (null == m_class)
                    {
                    // The parent is ECBackAndAheadElementsRuleBinder.Class, built by this read if
                    // needed.
                    m_class = ModelLightweightClass.Create<ReverseTransitionRule> (CLASS_ReverseTransitionRule, ECBackAndAheadElementsRuleBinder.Class,
                        ReverseTransitionRule.Create);
                    LightweightOptionType optionType = new LightweightOptionType (GetOptionDelegate, SetOptionDelegate);
                    // All three options share one option type and are told apart only by these
                    // indices.
                    m_class.Add (new LightweightProperty (PROP_ReverseTransitionRule_DirectionValue, optionType, PropertyIndex.DirectionValue));
                    m_class.Add (new LightweightProperty (PROP_ReverseTransitionRule_TransitionType, optionType, PropertyIndex.TransitionType));
                    m_class.Add (new LightweightProperty (PROP_ReverseTransitionRule_LoopOption, optionType, PropertyIndex.LoopOption));
                    }
                return m_class;
                }
            }
        
        /// <summary>
        /// DirectionValue maps to Direction, TransitionType to TransitionType and LoopOption to
        /// LoopOpton, each with an option type nested in ReverseTransitionRule. For example, index
        /// 5 matches case LoopOption and returns the handle of the LoopOpton entry. Any other index
        /// yields a null handle.
        /// </summary>
        public static void GetOptionDelegate (out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue)
            {
            PropertyIndex index = (PropertyIndex)propertyData;

            switch (index)
                {
                case PropertyIndex.DirectionValue:
                    {
                    OptionEntry<ReverseTransitionRule.ReverseTransitionDirection> option = (instanceData as ReverseTransitionRule).Direction;
                    optionEntryHandle = option.OptionEntryHandle;
                    return;
                    }
                case PropertyIndex.TransitionType:
                    {
                    OptionEntry<ReverseTransitionRule.ReverseTransitionType> option = (instanceData as ReverseTransitionRule).TransitionType;
                    optionEntryHandle = option.OptionEntryHandle;
                    return;
                    }
                case PropertyIndex.LoopOption:
                    {
                    OptionEntry<ReverseTransitionRule.LoopOption> option = (instanceData as ReverseTransitionRule).LoopOpton;
                    optionEntryHandle = option.OptionEntryHandle;
                    return;
                    }
                }

            optionEntryHandle = null;
            }
       
        /// <summary>
        /// Uses the same three-way mapping as the getter. Each matched case replaces the member
        /// with a new OptionEntry built from the handle; any other index is ignored.
        /// </summary>
        public static void SetOptionDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue, OptionEntryHandle value)
            {
            PropertyIndex index = (PropertyIndex)propertyData;

            switch(index)
                {
                case PropertyIndex.DirectionValue:
                    (instanceData as ReverseTransitionRule).Direction = new OptionEntry<ReverseTransitionRule.ReverseTransitionDirection> (value);
                    break;
                case PropertyIndex.TransitionType:
                    (instanceData as ReverseTransitionRule).TransitionType = new OptionEntry<ReverseTransitionRule.ReverseTransitionType> (value);
                    break;
                case PropertyIndex.LoopOption:
                    (instanceData as ReverseTransitionRule).LoopOpton = new OptionEntry<ReverseTransitionRule.LoopOption> (value);
                    break;
                }
            }
        }
    //==============================================================================
    public class ECSpiralBetweenElementsRuleBinder
        {
        private const string CLASS_SpiralBetweenElementsRule = "SpiralBetweenElementsRule";

        private const string PROP_SpiralBetweenElementsRule_SolutionSelection = "SolutionSelection";
        private const string PROP_SpiralBetweenElementsRule_FloatingElement = "FloatingElement";
        private const string PROP_SpiralBetweenElementsRule_Truncate = "Truncate";

        /// <summary>
        /// Only SolutionSelection (1) and FloatingElement (3) have indices, so the delegates serve
        /// just these two properties of this class.
        /// </summary>
        enum PropertyIndex
            {
            SolutionSelection = 1,
            FloatingElement = 3,
            }

        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
            {
            get
                {
                if (null == m_class)
                    {
                    // The parent is ECTransitionRuleBinder.Class, shared with the chamfer and
                    // line-between binders.
                    m_class = ModelLightweightClass.Create<SpiralBetweenElementsRule> (CLASS_SpiralBetweenElementsRule, ECTransitionRuleBinder.Class,
                        SpiralBetweenElementsRule.Create);
                    LightweightOptionType optionType = new LightweightOptionType (GetOptionDelegate, SetOptionDelegate);
                    // Only two properties are added, each tagged with its enum index.
                    m_class.Add (new LightweightProperty (PROP_SpiralBetweenElementsRule_SolutionSelection, optionType, PropertyIndex.SolutionSelection));
                    m_class.Add (new LightweightProperty (PROP_SpiralBetweenElementsRule_FloatingElement, optionType, PropertyIndex.FloatingElement));
                    }
                return m_class;
                }
            }
        
        /// <summary>
        /// SolutionSelection maps to the member SolutionSelect, typed by the SolutionSelection type
        /// nested in SpiralBetweenElementsRule. FloatingElement maps to the member of the same
        /// name, using the LTLFromCurveToCurveConstructor type. Any other index yields a null
        /// handle.
        /// </summary>
        public static void GetOptionDelegate (out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue)
            {
            PropertyIndex index = (PropertyIndex)propertyData;

            switch (index)
                {
                case PropertyIndex.SolutionSelection:
                    {
                    OptionEntry<SpiralBetweenElementsRule.SolutionSelection> option = (instanceData as SpiralBetweenElementsRule).SolutionSelect;
                    optionEntryHandle = option.OptionEntryHandle;
                    return;
                    }
                case PropertyIndex.FloatingElement:
                    {
                    OptionEntry<LTLFromCurveToCurveConstructor.FloatingElement> option = (instanceData as SpiralBetweenElementsRule).FloatingElement;
                    optionEntryHandle = option.OptionEntryHandle;
                    return;
                    }
                }

            optionEntryHandle = null;
            }

        /// <summary>
        /// Writes whichever of the two members the index selects, as a new OptionEntry built from
        /// the handle. Other indices leave the rule unchanged.
        /// </summary>
        public static void SetOptionDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue, OptionEntryHandle value)
            {
            PropertyIndex index = (PropertyIndex)propertyData;

            switch (index)
                {
                case PropertyIndex.SolutionSelection:
                    (instanceData as SpiralBetweenElementsRule).SolutionSelect = new OptionEntry<SpiralBetweenElementsRule.SolutionSelection> (value);
                    break;
                case PropertyIndex.FloatingElement:
                    (instanceData as SpiralBetweenElementsRule).FloatingElement = new OptionEntry<LTLFromCurveToCurveConstructor.FloatingElement> (value);
                    break;
                }
            }
        }
    //==============================================================================
    }
