/*
 * Describes curve-construction rule objects to the EC lightweight framework by building, per rule
 * type, a ModelLightweightClass whose properties are wired to static get/set delegates that read
 * and write the rule's members. Each binder builds its class in the static Class getter on first
 * access, caches it in m_class and returns that same object afterwards. Creating a class first
 * reads the Class of the binder it is built from: ECArcBetweenElementsRuleBinder pulls in
 * ECComplexTransitionRuleBinder, and the through-point and radius two-element circle binders pull
 * in ECCircleBy2ElementsRuleBinder. Each registered property carries a boxed PropertyIndex, which
 * its delegates receive as propertyData and switch on to choose the rule member. Option properties
 * pass OptionEntryHandle values that are wrapped in typed OptionEntry objects, while boolean
 * properties pass bools straight through.
 */
using System;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
using ECI = Bentley.ECObjects.Instance;
using ECL = Bentley.ECObjects.Lightweight;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    /// <summary>
    /// Exposes ComplexTransitionRule as an abstract EC class, created with no factory, carrying
    /// four option properties and two boolean properties. ECArcBetweenElementsRuleBinder builds its
    /// class from this one.
    /// </summary>
    public class ECComplexTransitionRuleBinder
        {
        /// <summary>
        /// Tags stored as each property's data and switched on by the delegates below. The values
        /// only need to be distinct inside this enum, because only this binder's delegates are
        /// registered for these properties.
        /// </summary>
        enum PropertyIndex
            {
            Sector = 1,
            FilletType = 2,
            BackTaperDefinitionMethod = 3,
            AheadTaperDefinitionMethod = 4,
            BackTaperOffsetReferenceToBaseElement = 5,
            AheadTaperOffsetReferenceToBaseElement = 6
            };

        /// <summary>
        /// EC names as seen through the class. The two boolean property names say ReferenceTo,
        /// while the rule members their delegates reach say RelativeTo.
        /// </summary>
        private const string CLASS_ComplexTransitionRule = "ComplexTransitionRule";
        private const string PROP_ComplexTransitionRule_Sector = "Sector";
        private const string PROP_ComplexTransitionRule_BackTaperDefinitionMethod = "BackTaperDefinitionMethod";
        private const string PROP_ComplexTransitionRule_AheadTaperDefinitionMethod = "AheadTaperDefinitionMethod";
        private const string PROP_ComplexTransitionRule_FilletType = "FilletType";
        private const string PROP_ComplexTransitionRule_BackTaperOffsetReferenceToBaseElement = "BackTaperOffsetReferenceToBaseElement";
        private const string PROP_ComplexTransitionRule_AheadTaperOffsetReferenceToBaseElement = "AheadTaperOffsetReferenceToBaseElement";

        /// <summary>
        /// Stays null until Class is first read, and after that holds the fully populated class.
        /// </summary>
        private static ModelLightweightClass m_class;  // this version of Class does not have a delegate to support CreateInstance

        /// <summary>
        /// Builds the class and its six properties once, then returns the cached instance on every
        /// later read.
        /// </summary>
        public static ModelLightweightClass Class
            {
            get
                {
                // The null test means the properties are added only on the first read. Later reads
                // return m_class as it is.
                if (null == m_class)
                    {
                    // Reading ECTransitionRuleBinder.Class here evaluates that binder's class
                    // before this one exists, so it is always available when this class is
                    // created.
                    m_class =
                        ModelLightweightClass.CreateAbstract<ComplexTransitionRule>
                        (
                        CLASS_ComplexTransitionRule,
                        ECTransitionRuleBinder.Class
                        );

                    // One option type, with a single get/set pair, is shared by all four option
                    // properties. The delegates tell those properties apart only by the
                    // PropertyIndex passed as the third constructor argument. Adding an option
                    // property therefore needs a new enum value plus a case in both
                    // GetOptionDelegate and SetOptionDelegate, or reads yield a null handle and
                    // writes do nothing.
                    LightweightOptionType sectorType = new LightweightOptionType(ECComplexTransitionRuleBinder.GetOptionDelegate, ECComplexTransitionRuleBinder.SetOptionDelegate);
                    // The cast to object boxes the enum value. The delegates unbox it again with
                    // (PropertyIndex)propertyData.
                    ECL.LightweightProperty sectorProperty = new ECL.LightweightProperty(PROP_ComplexTransitionRule_Sector, sectorType, (object)PropertyIndex.Sector);
                    m_class.Add(sectorProperty);
                    ECL.LightweightProperty fillet_property = new ECL.LightweightProperty(PROP_ComplexTransitionRule_FilletType, sectorType, (object)PropertyIndex.FilletType);
                    m_class.Add(fillet_property);
                    ECL.LightweightProperty backTaperDef = new ECL.LightweightProperty(PROP_ComplexTransitionRule_BackTaperDefinitionMethod, sectorType, (object)PropertyIndex.BackTaperDefinitionMethod);
                    m_class.Add(backTaperDef);
                    ECL.LightweightProperty aheadTaperDef = new ECL.LightweightProperty(PROP_ComplexTransitionRule_AheadTaperDefinitionMethod, sectorType, (object)PropertyIndex.AheadTaperDefinitionMethod);
                    m_class.Add(aheadTaperDef);
                    // A single boolean type is shared by the two taper-offset properties.
                    // GetBooleanDelegate and SetBooleanDelegate dispatch on indices 5 and 6.
                    ECL.LightweightBooleanType booleanType = new ECL.LightweightBooleanType
                        (
                        ECComplexTransitionRuleBinder.GetBooleanDelegate,
                        ECComplexTransitionRuleBinder.SetBooleanDelegate
                        );

                    // The EC property BackTaperOffsetReferenceToBaseElement is read and written
                    // through rule.BackTaperOffsetRelativeToBaseElement.
                    ECL.LightweightProperty eptor = new ECL.LightweightProperty
                        (
                        PROP_ComplexTransitionRule_BackTaperOffsetReferenceToBaseElement,
                        booleanType,
                        (object)PropertyIndex.BackTaperOffsetReferenceToBaseElement
                        );
                    m_class.Add(eptor);

                    // The ahead-side counterpart, bound to
                    // rule.AheadTaperOffsetRelativeToBaseElement.
                    ECL.LightweightProperty eptor2 = new ECL.LightweightProperty
                        (
                        PROP_ComplexTransitionRule_AheadTaperOffsetReferenceToBaseElement,
                        booleanType,
                        (object)PropertyIndex.AheadTaperOffsetReferenceToBaseElement
                        );
                    m_class.Add(eptor2);
                    }

                return m_class;
                }
            }

        /// <summary>
        /// Returns the handle of the rule's current OptionEntry for the requested property. For
        /// example, boxed PropertyIndex.FilletType (2) yields rule.FilletType.OptionEntryHandle. A
        /// non-ComplexTransitionRule instanceData makes the hard cast throw InvalidCastException.
        /// Any index outside 1 to 4 yields a null handle.
        /// </summary>
        public static void GetOptionDelegate(out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, ECI.IECPropertyValue propValue)
            {
            // Unboxes the tag stored when the property was added to Class.
            PropertyIndex pi = (PropertyIndex)propertyData;
            switch (pi)
                {
                case PropertyIndex.Sector:
                    {
                    ComplexTransitionRule rule = (ComplexTransitionRule)instanceData;
                    // TransitionSector is the rule member behind the EC property named Sector.
                    OptionEntry<TransitionSector> sector = rule.TransitionSector;
                    optionEntryHandle = sector.OptionEntryHandle;
                    break;
                    }
                case PropertyIndex.FilletType:
                    {
                    ComplexTransitionRule rule = (ComplexTransitionRule)instanceData;
                    OptionEntry<FilletMethod> fillet = rule.FilletType;
                    optionEntryHandle = fillet.OptionEntryHandle;
                    break;
                    }
                case PropertyIndex.BackTaperDefinitionMethod:
                    {
                    ComplexTransitionRule rule = (ComplexTransitionRule)instanceData;
                    OptionEntry<TaperDefinitionMethod> def = rule.BackTaperDefinitionMethod;
                    optionEntryHandle = def.OptionEntryHandle;
                    break;
                    }
                case PropertyIndex.AheadTaperDefinitionMethod:
                    {
                    ComplexTransitionRule rule = (ComplexTransitionRule)instanceData;
                    OptionEntry<TaperDefinitionMethod> def = rule.AheadTaperDefinitionMethod;
                    optionEntryHandle = def.OptionEntryHandle;
                    break;
                    }
                // An out parameter must be assigned on every path, so unmatched indices report a
                // null handle instead of leaving it unset.
                default:
                    {
                    optionEntryHandle = null;
                    break;
                    }
                }
            }

        /// <summary>
        /// Writes an option by wrapping the incoming handle in a new OptionEntry of the member's
        /// enum type and assigning it. This replaces the rule's entry object rather than changing
        /// the existing one. With no default case, an index outside 1 to 4 leaves the rule
        /// unchanged.
        /// </summary>
        public static void SetOptionDelegate
            (
            object instanceData,
            object propertyData,
            int arrayIndex,
            ECI.IECPropertyValue propValue,
            OptionEntryHandle value
            )
            {
            PropertyIndex pi = (PropertyIndex)propertyData;
            switch (pi)
                {
                case PropertyIndex.Sector:
                    {
                    ComplexTransitionRule rule = (ComplexTransitionRule)instanceData;
                    // The generic argument must match the member's type: TransitionSector for the
                    // sector, FilletMethod for the fillet and TaperDefinitionMethod for both
                    // tapers.
                    rule.TransitionSector = new OptionEntry<TransitionSector>(value);
                    break;
                    }
                case PropertyIndex.FilletType:
                    {
                    ComplexTransitionRule rule = (ComplexTransitionRule)instanceData;
                    rule.FilletType = new OptionEntry<FilletMethod>(value);
                    break;
                    }
                case PropertyIndex.BackTaperDefinitionMethod:
                    {
                    ComplexTransitionRule rule = (ComplexTransitionRule)instanceData;
                    rule.BackTaperDefinitionMethod = new OptionEntry<TaperDefinitionMethod>(value);
                    break;
                    }
                case PropertyIndex.AheadTaperDefinitionMethod:
                    {
                    ComplexTransitionRule rule = (ComplexTransitionRule)instanceData;
                    rule.AheadTaperDefinitionMethod = new OptionEntry<TaperDefinitionMethod>(value);
                    break;
                    }
                }
            }

        /// <summary>
        /// Reads one of the two taper-offset flags from the rule. Any other index returns false, so
        /// a false result does not by itself show that the property was matched.
        /// </summary>
        static bool GetBooleanDelegate
            (
            Object instanceData,
            Object propertyData,
            int arrayIndex,
            ECI.IECPropertyValue propVal
            )
            {
            PropertyIndex hint = (PropertyIndex)propertyData;
            switch (hint)
                {
                case PropertyIndex.BackTaperOffsetReferenceToBaseElement:
                    {
                    // The hard cast throws if the instance is not a ComplexTransitionRule, unlike
                    // the circle binders' as-and-null-check pattern.
                    ComplexTransitionRule rule = (ComplexTransitionRule)instanceData;
                    return rule.BackTaperOffsetRelativeToBaseElement;
                    }
                case PropertyIndex.AheadTaperOffsetReferenceToBaseElement:
                    {
                    ComplexTransitionRule rule = (ComplexTransitionRule)instanceData;
                    return rule.AheadTaperOffsetRelativeToBaseElement;
                    }
                default:
                    {
                    return false;
                    }
                }
            }

        /// <summary>
        /// Stores the incoming bool on the matching taper-offset member. Any other index leaves the
        /// rule untouched.
        /// </summary>
        static void SetBooleanDelegate
            (
            Object instanceData,
            Object propertyData,
            int arrayIndex,
            ECI.IECPropertyValue propVal,
            bool value
            )
            {
            PropertyIndex hint = (PropertyIndex)propertyData;
            switch (hint)
                {
                case PropertyIndex.BackTaperOffsetReferenceToBaseElement:
                    {
                    ComplexTransitionRule rule = (ComplexTransitionRule)instanceData;
                    rule.BackTaperOffsetRelativeToBaseElement = value;
                    break;
                    }
                case PropertyIndex.AheadTaperOffsetReferenceToBaseElement:
                    {
                    ComplexTransitionRule rule = (ComplexTransitionRule)instanceData;
                    rule.AheadTaperOffsetRelativeToBaseElement = value;
                    break;
                    }
                default:
                    {
                    break;
                    }
                }
            return;
            }

        }

    /// <summary>
    /// Exposes CircleByThroughPointRadiusElementRule as a concrete EC class built from
    /// ECCircleRuleBinder.Class. It adds a boolean StartPointConstraint and an option SideValue.
    /// </summary>
    public class ECCircleByThroughPointRadiusElementRuleBinder
        {
        /// <summary>
        /// Starts at 0, unlike the complex transition enum. Overlapping numbers across binders do
        /// not collide, because each property is tied to its own binder's delegates.
        /// </summary>
        enum PropertyIndex
            {
            StartPointConstraint=0,
            SideValue=1
            };
        private const string CLASS_CircleByThroughPointRadiusElementRule = "CircleByThroughPointRadiusElementRule";
        private const string PROP_CircleByThroughPointRadiusElementRule_StartPointConstraint = "StartPointConstraint";
        private const string PROP_CircleByThroughPointRadiusElementRule_SideValue = "SideValue";

        private static ModelLightweightClass m_class;

        public static ModelLightweightClass Class {
            get {
                if (null == m_class) {

                    // Create, unlike CreateAbstract, is given
                    // CircleByThroughPointRadiusElementRule.Create as the factory for new
                    // instances.
                    m_class = ModelLightweightClass.Create<CircleByThroughPointRadiusElementRule>(
                        CLASS_CircleByThroughPointRadiusElementRule,
                        ECCircleRuleBinder.Class,
                        CircleByThroughPointRadiusElementRule.Create);

                    // Here each property gets its own inline type instance, with exactly one
                    // delegate pair per type.
                    ECL.LightweightProperty startPointProperty = new ECL.LightweightProperty(
                        PROP_CircleByThroughPointRadiusElementRule_StartPointConstraint,
                        new ECL.LightweightBooleanType(GetBoolean, SetBoolean),
                        (object)PropertyIndex.StartPointConstraint);
                    m_class.Add(startPointProperty);

                    // The EC name SideValue maps to the rule member Side.
                    ECL.LightweightProperty sideValueProperty = new ECL.LightweightProperty(PROP_CircleByThroughPointRadiusElementRule_SideValue, new LightweightOptionType(GetOptionDelegate, SetOptionDelegate), (object)PropertyIndex.SideValue);
                    m_class.Add(sideValueProperty);
                    }

                return m_class;
                }
            }

        /// <summary>
        /// Uses as plus a null check, so a null or differently typed instance is ignored rather
        /// than throwing. Only the StartPointConstraint tag writes anything.
        /// </summary>
        static void SetBoolean(object instanceData, object propertyData, int arrayIndex, ECI.IECPropertyValue propVal, bool value) {
            CircleByThroughPointRadiusElementRule rule = instanceData as CircleByThroughPointRadiusElementRule;
            if (null != rule) {
                PropertyIndex hint = (PropertyIndex)propertyData;
                if (hint == PropertyIndex.StartPointConstraint) {
                    rule.StartPointConstraint = value;
                    }
                }
            }

        /// <summary>
        /// Returns rule.StartPointConstraint for the StartPointConstraint tag. It returns false
        /// when the instance is null or of another type, or when the tag differs.
        /// </summary>
        static bool GetBoolean(object instanceData, object propertyData, int arrayIndex, ECI.IECPropertyValue propVal) {
            CircleByThroughPointRadiusElementRule rule = instanceData as CircleByThroughPointRadiusElementRule;
            if (null != rule) {
                PropertyIndex hint = (PropertyIndex)propertyData;
                if (hint == PropertyIndex.StartPointConstraint) {
                    return rule.StartPointConstraint;
                    }
                }

            return false;
            }

        /// <summary>
        /// Reports rule.Side's handle for the SideValue tag and null for any other tag. The cast to
        /// the rule type is a hard cast here, unlike in the boolean delegates.
        /// </summary>
        static void GetOptionDelegate
           (
           out OptionEntryHandle optionEntryHandle,
           Object instanceData,
           Object propertyData,
           int arrayIndex,
           ECI.IECPropertyValue propVal
           )
            {
            PropertyIndex hint = (PropertyIndex)propertyData;

            switch (hint)
                {
                case PropertyIndex.SideValue:
                    {
                    CircleByThroughPointRadiusElementRule rule = (CircleByThroughPointRadiusElementRule)instanceData;
                    OptionEntry<CircleRule.CircleSide> start = rule.Side;
                    optionEntryHandle = start.OptionEntryHandle;
                    break;
                    }
                default:
                    {
                    optionEntryHandle = null;
                    break;
                    }
                }
            }

        /// <summary>
        /// Replaces rule.Side with a new OptionEntry&lt;CircleRule.CircleSide&gt; around the
        /// handle. Other tags fall to the empty default and change nothing.
        /// </summary>
        static void SetOptionDelegate
            (
            Object instanceData,
            Object propertyData,
            int arrayIndex,
            ECI.IECPropertyValue propVal,
            OptionEntryHandle value
            )
            {
            PropertyIndex hint = (PropertyIndex)propertyData;
            switch (hint)
                {
                case PropertyIndex.SideValue:
                    {
                    CircleByThroughPointRadiusElementRule rule = (CircleByThroughPointRadiusElementRule)instanceData;
                    rule.Side = new OptionEntry<CircleRule.CircleSide>(value);
                    break;
                    }
                default:
                    {
                    break;
                    }
                }
            }

        }

    /// <summary>
    /// Same layout as ECCircleByThroughPointRadiusElementRuleBinder, but bound to
    /// CircleBy2ThroughPointsElementRule and its own class name and factory.
    /// </summary>
    public class ECCircleBy2ThroughPointsElementRuleBinder
        {
        enum PropertyIndex
            {
            StartPointConstraint = 0,
            SideValue = 1
            };
        private const string CLASS_CircleBy2ThroughPointsElementRule = "CircleBy2ThroughPointsElementRule";
        private const string PROP_CircleBy2ThroughPointsElementRule_StartPointConstraint = "StartPointConstraint";
        private const string PROP_CircleBy2ThroughPointsElementRule_SideValue = "SideValue";

        private static ModelLightweightClass m_class;

        public static ModelLightweightClass Class {
            get {
                if (null == m_class) {

                    // Builds on ECCircleRuleBinder.Class and registers
                    // CircleBy2ThroughPointsElementRule.Create as the factory.
                    m_class = ModelLightweightClass.Create<CircleBy2ThroughPointsElementRule>(
                        CLASS_CircleBy2ThroughPointsElementRule,
                        ECCircleRuleBinder.Class,
                        CircleBy2ThroughPointsElementRule.Create);

                    // Boolean property tagged 0. GetBoolean and SetBoolean below act only when
                    // they see this tag.
                    ECL.LightweightProperty startPointProperty = new ECL.LightweightProperty(
                        PROP_CircleBy2ThroughPointsElementRule_StartPointConstraint,
                        new ECL.LightweightBooleanType(GetBoolean, SetBoolean),
                        (object)PropertyIndex.StartPointConstraint);
                    m_class.Add(startPointProperty);

                    // Option property tagged 1. The EC name SideValue reaches the rule member
                    // Side.
                    ECL.LightweightProperty sideValueProperty = new ECL.LightweightProperty(PROP_CircleBy2ThroughPointsElementRule_SideValue, new LightweightOptionType(GetOptionDelegate, SetOptionDelegate), (object)PropertyIndex.SideValue);
                    m_class.Add(sideValueProperty);
                    }

                return m_class;
                }
            }

        /// <summary>
        /// A null or mistyped instance, or a tag other than StartPointConstraint, is silently
        /// ignored.
        /// </summary>
        static void SetBoolean(object instanceData, object propertyData, int arrayIndex, ECI.IECPropertyValue propVal, bool value) {
            CircleBy2ThroughPointsElementRule rule = instanceData as CircleBy2ThroughPointsElementRule;
            if (null != rule) {
                PropertyIndex hint = (PropertyIndex)propertyData;
                if (hint == PropertyIndex.StartPointConstraint) {
                    rule.StartPointConstraint = value;
                    }
                }
            }

        /// <summary>
        /// Falls back to false whenever the instance cast fails or the tag is not
        /// StartPointConstraint.
        /// </summary>
        static bool GetBoolean(object instanceData, object propertyData, int arrayIndex, ECI.IECPropertyValue propVal) {
            CircleBy2ThroughPointsElementRule rule = instanceData as CircleBy2ThroughPointsElementRule;
            if (null != rule) {
                PropertyIndex hint = (PropertyIndex)propertyData;
                if (hint == PropertyIndex.StartPointConstraint) {
                    return rule.StartPointConstraint;
                    }
                }

            return false;
            }

        /// <summary>
        /// Returns rule.Side's handle for SideValue. The out parameter is set to null for anything
        /// else.
        /// </summary>
        static void GetOptionDelegate
           (
           out OptionEntryHandle optionEntryHandle,
           Object instanceData,
           Object propertyData,
           int arrayIndex,
           ECI.IECPropertyValue propVal
           )
            {
            PropertyIndex hint = (PropertyIndex)propertyData;

            switch (hint)
                {
                case PropertyIndex.SideValue:
                    {
                    CircleBy2ThroughPointsElementRule rule = (CircleBy2ThroughPointsElementRule)instanceData;
                    OptionEntry<CircleRule.CircleSide> start = rule.Side;
                    optionEntryHandle = start.OptionEntryHandle;
                    break;
                    }
                default:
                    {
                    optionEntryHandle = null;
                    break;
                    }
                }
            }

        /// <summary>
        /// Wraps the handle in a new OptionEntry&lt;CircleRule.CircleSide&gt; and stores it in
        /// rule.Side. Other tags do nothing.
        /// </summary>
        static void SetOptionDelegate
            (
            Object instanceData,
            Object propertyData,
            int arrayIndex,
            ECI.IECPropertyValue propVal,
            OptionEntryHandle value
            )
            {
            PropertyIndex hint = (PropertyIndex)propertyData;
            switch (hint)
                {
                case PropertyIndex.SideValue:
                    {
                    CircleBy2ThroughPointsElementRule rule = (CircleBy2ThroughPointsElementRule)instanceData;
                    rule.Side = new OptionEntry<CircleRule.CircleSide>(value);
                    break;
                    }
                default:
                    {
                    break;
                    }
                }
            }

        }

    /// <summary>
    /// Registers CircleByThroughPoint2ElementsRule under its EC name with its factory, built from
    /// ECCircleBy2ElementsRuleBinder.Class. It adds no properties of its own here.
    /// </summary>
    public class ECCircleByThroughPoint2ElementsRuleBinder
        {
        private const string CLASS_CircleByThroughPoint2ElementsRule = "CircleByThroughPoint2ElementsRule";

        private static ModelLightweightClass m_class;

        public static ModelLightweightClass Class {
            get {
                if (null == m_class) {
                    // Reading ECCircleBy2ElementsRuleBinder.Class first builds and caches that
                    // abstract class, along with its Side property, if no earlier access has done
                    // so.
                    m_class = ModelLightweightClass.Create<CircleByThroughPoint2ElementsRule>(
                        CLASS_CircleByThroughPoint2ElementsRule,
                        ECCircleBy2ElementsRuleBinder.Class,
                        CircleByThroughPoint2ElementsRule.Create);
                    }

                return m_class;
                }
            }
        }

    /// <summary>
    /// Exposes CircleBy2ElementsRule as an abstract EC class built from ECCircleRuleBinder.Class,
    /// adding a single option property, Side. The radius and through-point two-element circle
    /// binders build on it.
    /// </summary>
    public class ECCircleBy2ElementsRuleBinder
        {
        /// <summary>
        /// The only tag is 1. Its delegates switch on it, even though this is the sole property
        /// they serve.
        /// </summary>
        enum PropertyIndex
            {
            Side = 1
            };
        private const string CLASS_CircleBy2ElementsRule = "CircleBy2ElementsRule";
        private const string PROP_CircleBy2ElementsRule_Side = "Side";

        private static ModelLightweightClass m_class;  // this version of Class does not have a delegate to support CreateInstance

        public static ModelLightweightClass Class
            {
            get
                {
                if (null == m_class)
                    {
                    // No factory is supplied, matching the existing note on m_class.
                    m_class =
                        ModelLightweightClass.CreateAbstract<CircleBy2ElementsRule>
                        (
                        CLASS_CircleBy2ElementsRule,
                        ECCircleRuleBinder.Class
                        );

                    // The option type is bound to this binder's delegate pair. Only the Side
                    // property uses it.
                    LightweightOptionType sideType = new LightweightOptionType(ECCircleBy2ElementsRuleBinder.GetOptionDelegate, ECCircleBy2ElementsRuleBinder.SetOptionDelegate);
                    ECL.LightweightProperty sideProperty = new ECL.LightweightProperty(PROP_CircleBy2ElementsRule_Side, sideType, (object)PropertyIndex.Side);
                    m_class.Add(sideProperty);
                    }

                return m_class;
                }
            }

        /// <summary>
        /// For the Side tag, returns the handle of rule.Side. Any other tag yields null. A
        /// non-CircleBy2ElementsRule instance makes the cast throw.
        /// </summary>
        public static void GetOptionDelegate(out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, ECI.IECPropertyValue propValue)
            {
            PropertyIndex pi = (PropertyIndex)propertyData;
            switch (pi)
                {
                case PropertyIndex.Side:
                    {
                    CircleBy2ElementsRule rule = (CircleBy2ElementsRule)instanceData;
                    OptionEntry<CircleRule.CircleSide> start = rule.Side;
                    optionEntryHandle = start.OptionEntryHandle;
                    break;
                    }
                default:
                    {
                    optionEntryHandle = null;
                    break;
                    }
                }
            }

        /// <summary>
        /// Assigns a freshly wrapped OptionEntry&lt;CircleRule.CircleSide&gt; to rule.Side. With no
        /// default case, unmatched tags simply fall through with no effect.
        /// </summary>
        public static void SetOptionDelegate
            (
            object instanceData,
            object propertyData,
            int arrayIndex,
            ECI.IECPropertyValue propValue,
            OptionEntryHandle value
            )
            {
            PropertyIndex pi = (PropertyIndex)propertyData;
            switch (pi)
                {

                case PropertyIndex.Side:
                    {
                    CircleBy2ElementsRule rule = (CircleBy2ElementsRule)instanceData;
                    rule.Side = new OptionEntry<CircleRule.CircleSide>(value);
                    break;
                    }

                }
            }
        }

    /// <summary>
    /// Registers CircleByRadius2ElementsRule under its EC name with its factory, built from
    /// ECCircleBy2ElementsRuleBinder.Class. It adds no properties of its own here.
    /// </summary>
    public class ECCircleByRadius2ElementsRuleBinder
        {
        private const string CLASS_CircleByRadius2ElementsRule = "CircleByRadius2ElementsRule";

        private static ModelLightweightClass m_class;

        public static ModelLightweightClass Class {
            get {
                if (null == m_class) {
                    m_class = ModelLightweightClass.Create<CircleByRadius2ElementsRule>(
                        CLASS_CircleByRadius2ElementsRule,
                        ECCircleBy2ElementsRuleBinder.Class,
                        CircleByRadius2ElementsRule.Create);
                    }

                return m_class;
                }
            }
        }

    /// <summary>
    /// Exposes ArcBetweenElementsRule as a concrete EC class built from
    /// ECComplexTransitionRuleBinder.Class. It adds two option properties, SolutionSelection and
    /// CurveType.
    /// </summary>
    public class ECArcBetweenElementsRuleBinder
        {
        /// <summary>
        /// The values 1 and 3 also appear in ECComplexTransitionRuleBinder's enum, as Sector and
        /// BackTaperDefinitionMethod. They are handled separately because each property is
        /// registered with its own binder's delegates.
        /// </summary>
        enum PropertyIndex
            {
            SolutionSelection = 1,
            CurveType = 3
            };

        private const string CLASS_ArcBetweenElementsRule = "ArcBetweenElementsRule";
        private const string PROP_ArcBetweenElementsRule_SolutionSelection = "SolutionSelection";
        private const string PROP_ArcBetweenElementsRule_CurveType = "CurveType";
        private const string PROP_ArcBetweenElementRule_Truncate = "Truncate";
        private static ModelLightweightClass m_class;

        public static ModelLightweightClass Class {
            get {
                if (null == m_class) {

                    // Reading ECComplexTransitionRuleBinder.Class builds that abstract class, with
                    // its six properties, before this one is created.
                    // ArcBetweenElementsRule.Create is the factory.
                    m_class = ModelLightweightClass.Create<ArcBetweenElementsRule>(
                        CLASS_ArcBetweenElementsRule,
                        ECComplexTransitionRuleBinder.Class,
                        ArcBetweenElementsRule.Create);

                    // One option type serves both properties, so GetOptionDelegate and
                    // SetOptionDelegate must handle both tags.
                    LightweightOptionType optionType = new LightweightOptionType(GetOptionDelegate, SetOptionDelegate);
                    ECL.LightweightProperty solutionSelectionProperty = new ECL.LightweightProperty(
                        PROP_ArcBetweenElementsRule_SolutionSelection,
                        optionType,
                        (object)PropertyIndex.SolutionSelection);
                    m_class.Add(solutionSelectionProperty);
                    // The EC name CurveType maps to the rule member CurveTypeAtEnd.
                    ECL.LightweightProperty curveTypeProperty = new ECL.LightweightProperty(
                        PROP_ArcBetweenElementsRule_CurveType,
                        optionType,
                        (object)PropertyIndex.CurveType);
                    m_class.Add(curveTypeProperty);
                    }

                return m_class;
                }
            }

        /// <summary>
        /// Returns the handle of rule.SolutionSelection (ArcArcTransitionSolution) or of
        /// rule.CurveTypeAtEnd (CurveType), chosen by tag. Any other tag yields null.
        /// </summary>
        public static void GetOptionDelegate(out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, ECI.IECPropertyValue propValue)
            {
            PropertyIndex pi = (PropertyIndex)propertyData;
            switch (pi)
                {
                case PropertyIndex.SolutionSelection:
                    {
                    ArcBetweenElementsRule rule = (ArcBetweenElementsRule)instanceData;
                    OptionEntry<ArcArcTransitionSolution> sector = rule.SolutionSelection;
                    optionEntryHandle = sector.OptionEntryHandle;
                    break;
                    }
                case PropertyIndex.CurveType:
                    {
                    ArcBetweenElementsRule rule = (ArcBetweenElementsRule)instanceData;
                    OptionEntry<CurveType> ct = rule.CurveTypeAtEnd;
                    optionEntryHandle = ct.OptionEntryHandle;
                    break;
                    }
                default:
                    {
                    optionEntryHandle = null;
                    break;
                    }
                }
            }

        /// <summary>
        /// Wraps the handle in a new OptionEntry of the matching enum type and assigns it to the
        /// chosen member. An unmatched tag changes nothing, because there is no default case.
        /// </summary>
        public static void SetOptionDelegate
            (
            object instanceData,
            object propertyData,
            int arrayIndex,
            ECI.IECPropertyValue propValue,
            OptionEntryHandle value
            )
            {
            PropertyIndex pi = (PropertyIndex)propertyData;
            switch (pi)
                {
                case PropertyIndex.SolutionSelection:
                    {
                    ArcBetweenElementsRule rule = (ArcBetweenElementsRule)instanceData;
                    rule.SolutionSelection = new OptionEntry<ArcArcTransitionSolution>(value);
                    break;
                    }
                case PropertyIndex.CurveType:
                    {
                    ArcBetweenElementsRule rule = (ArcBetweenElementsRule)instanceData;
                    rule.CurveTypeAtEnd = new OptionEntry<CurveType>(value);
                    break;
                    }
                }
            }

        }

    /// <summary>
    /// Registers LineBy2LinElemConstraintRule under its EC name with its factory, built from
    /// ECLineRuleBinder.Class. It adds no properties of its own here.
    /// </summary>
    public class ECLineBy2LinElemConstraintRuleBinder
        {
        private const string CLASS_LineBy2LinElemConstraintRule = "LineBy2LinElemConstraintRule";

        private static ModelLightweightClass m_class;

        public static ModelLightweightClass Class {
            get {
                if (null == m_class) {
                    m_class = ModelLightweightClass.Create<LineBy2LinElemConstraintRule>(
                        CLASS_LineBy2LinElemConstraintRule,
                        ECLineRuleBinder.Class,
                        LineBy2LinElemConstraintRule.Create);
                    }

                return m_class;
                }
            }
        }
    }
