/*
 * Registers rule types from the linear-geometry model as lightweight EC classes, with one binder
 * per rule type. Each binder builds its ModelLightweightClass the first time its static Class
 * property is read. It names the EC class, derives it from another binder's Class (reading that
 * property builds the parent first) and, for concrete types, passes a factory that makes a new
 * rule instance. Properties are added as LightweightProperty objects that pair a name with a typed
 * accessor and a PropertyIndex value. The delegates get that value back as propertyData, so one
 * static get/set pair can serve several properties by comparing it. One binder also routes a named
 * relationship to the rule's owner holder.
 */
using System;
using System.Linq;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Formatting;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects;
using Bentley.Exceptions;
using Bentley.RalmeNo.Objects.EC;
using Bentley.GeometryNET;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.GeometryModel.Elements;
using Bentley.RalmeNo.GeometryModel.Graphics.Code;
using Bentley.RalmeNo.LinearGeometry.Schema;
using Bentley.RalmeNo.GeometryModel.SDK;
using Bentley.RalmeNo.TMGraphicalFiltersModel;
using Bentley.RalmeNo.Geometry.ParametricCell;
using Bentley.RalmeNo;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    /// <summary>
    /// class to bind a best fit horizontal rule to the ec schema
    /// </summary>
    public class ECBestFitHorizontalRuleBinder
        {
        #region Class
        /// <summary>
        /// EC class name for BestFitHorizontalRule; the property names below are EC names, and two
        /// of them differ from the rule members they map to (IncludeSpirals and
        /// ForceSymmetricalSpirals).
        /// </summary>
        private const string CLASS_BestFitHorizontalRule = "BestFitHorizontalRule";
        private const string Property_BestFit = "BestFit";
        private const string Property_IncludeTransitions = "BestFitIncludeTransitions";
        private const string Property_ForceSymmetricalTransitions = "BestFitForceSymmetricalTransitions";
        /// <summary>
        /// Cached class definition, null until Class is first read; later reads return this same
        /// object, so the properties are added only on that first read.
        /// </summary>
        private static ModelLightweightClass m_class; // = null
        /// <summary>
        /// Gets the smart class object.
        /// </summary>
        public static ModelLightweightClass Class
            {
            get
                {
                // The body runs once: it creates the class, adds three properties and caches the
                // result. Reading ECBaseLinElemHorizontalRuleBinder.Class as the parent argument
                // builds that parent class first if it does not exist yet.
                if (m_class == null)
                    {
                    // Create the class
                    m_class = ModelLightweightClass.Create<BestFitHorizontalRule> (CLASS_BestFitHorizontalRule, ECBaseLinElemHorizontalRuleBinder.Class, () => { return new BestFitHorizontalRule (); });

                    //
                    // Property
                    //
                    LightweightOptionType lightweightOptionType = new LightweightOptionType (GetOptionDelegate, SetOptionDelegate);

                    // The index is boxed into the property and handed back as propertyData to
                    // GetOptionDelegate and SetOptionDelegate, which compare it to BestFit to
                    // choose the member.
                    PropertyIndex propertyIndex = ECBestFitHorizontalRuleBinder.PropertyIndex.BestFit;

                    LightweightProperty LightweightProperty = new LightweightProperty (Property_BestFit, lightweightOptionType, propertyIndex);

                    m_class.Add (LightweightProperty);

                    //
                    // Property
                    //
                    LightweightEntryStructType<BoolEntry> lightweightOptionStructType = new LightweightEntryStructType<BoolEntry> (GetBoolDelegate, SetBoolDelegate);

                    // IncludeSpirals and ForceSymmetricalSpirals share one struct type and its
                    // delegate pair; only the index given here (2, later 3) lets GetBoolDelegate
                    // and SetBoolDelegate tell the two properties apart.
                    propertyIndex = ECBestFitHorizontalRuleBinder.PropertyIndex.IncludeSpirals;

                    LightweightProperty = new LightweightProperty (Property_IncludeTransitions, lightweightOptionStructType, propertyIndex);

                    m_class.Add (LightweightProperty);

                    //
                    // Property
                    //
                    propertyIndex = ECBestFitHorizontalRuleBinder.PropertyIndex.ForceSymmetricalSpirals;

                    // Reuses lightweightOptionStructType with index 3, so reading this property
                    // calls GetBoolDelegate with propertyData 3, which returns the rule's
                    // ForceSymmetricalSpirals entry.
                    LightweightProperty = new LightweightProperty (Property_ForceSymmetricalTransitions, lightweightOptionStructType, propertyIndex);

                    m_class.Add (LightweightProperty);
                    }

                return m_class;
                }
            }

        /// <summary>
        /// Values stored with each property and compared against propertyData in the delegates;
        /// BestFit, IncludeSpirals and ForceSymmetricalSpirals are the ones Class passes to
        /// LightweightProperty.
        /// </summary>
        private enum PropertyIndex
            {
            BestFit = 1,
            IncludeSpirals = 2,
            ForceSymmetricalSpirals = 3,
            RoundRadii = 4,
            RoundSpirals = 5,
            RoundBetweenAdjacentLines = 6,
            }

        /// <summary>
        /// Returns the OptionEntryHandle held by the rule's BestFit option entry; for any other
        /// index the out handle is null. instanceData is cast with as, so an object of another type
        /// becomes null and the member access throws NullReferenceException.
        /// </summary>
        private static void GetOptionDelegate (out OptionEntryHandle optionEntryHandle, Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal)
            {
            if ((int) propertyData == (int) PropertyIndex.BestFit)
                {
                // Get the option entry handle
                OptionEntry<BestFitHorizontalOption> fitOption = (instanceData as BestFitHorizontalRule).BestFit;

                optionEntryHandle = fitOption.OptionEntryHandle;
                }
            else
                optionEntryHandle = null;
            }

        /// <summary>
        /// Replaces the rule's BestFit entry with a new OptionEntry wrapping the incoming handle;
        /// any other index leaves the rule unchanged.
        /// </summary>
        private static void SetOptionDelegate (Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal, OptionEntryHandle value)
            {
            if ((int) propertyData == (int) PropertyIndex.BestFit)
                (instanceData as BestFitHorizontalRule).BestFit = new OptionEntry<BestFitHorizontalOption> (value);
            }

        /// <summary>
        /// For index 2 or 3 returns the rule's own BoolEntry object rather than a copy of its
        /// value; any other index yields a new BoolEntry holding false.
        /// </summary>
        private static void GetBoolDelegate (out BoolEntry entry, Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propValue)
            {
            BestFitHorizontalRule rule = instanceData as BestFitHorizontalRule;
            // Unboxing the boxed PropertyIndex straight to int works because int is the enum's
            // underlying type.
            int pi = (int) propertyData;
            if (pi == (int) PropertyIndex.IncludeSpirals)
                entry = rule.IncludeSpirals;
            else if (pi == (int) PropertyIndex.ForceSymmetricalSpirals)
                entry = rule.ForceSymmetricalSpirals;
            else
                entry = new BoolEntry (false);
            }

        /// <summary>
        /// Copies value.Value into the rule's existing BoolEntry instead of replacing the entry as
        /// SetOptionDelegate does, so the rule keeps the same entry object. Indices other than 2
        /// and 3 are ignored.
        /// </summary>
        private static void SetBoolDelegate (Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propValue, BoolEntry value)
            {
            int pi = (int) propertyData;
            BestFitHorizontalRule rule = instanceData as BestFitHorizontalRule;

            if (pi == (int) PropertyIndex.IncludeSpirals)
                rule.IncludeSpirals.Value = value.Value;
            else if (pi == (int) PropertyIndex.ForceSymmetricalSpirals)
                rule.ForceSymmetricalSpirals.Value = value.Value;
            }

        #endregion
        }

    /// <summary>
    /// class to bind a horizontal rule running between two other horizontal elements to the ec schema
    /// </summary>
    public class ECLinElemToLinElemStartEndDistanceRuleBinder
        {
        #region Class
        /// <summary>
        /// EC class and property names for LinElemToLinElemStartEndDistanceRule.
        /// </summary>
        private const string CLASS_LinElemToLinElemStartEndDistanceRule = "LinElemToLinElemStartEndDistanceRule";
        private const string PROP_LinElemToLinElemStartEndDistanceRule_StartDistanceMethod = "StartDistanceMethod";
        private const string PROP_LinElemToLinElemStartEndDistanceRule_EndDistanceMethod = "EndDistanceMethod";
        private const string PROP_LinElemToLinElemStartEndDistanceRule_CopyStationing = "CopyStationing";

        /// <summary>
        /// Boxed into each property and switched on as propertyData in the delegates below;
        /// numbering here starts at 0.
        /// </summary>
        private enum PropertyIndex
            {
            StartDistanceMethod = 0,
            EndDistanceMethod = 1,
            CopyStationing = 2
            }

        /// <summary>
        /// Cached class, built once on the first read of Class.
        /// </summary>
        private static ModelLightweightClass m_class; // = null
        /// <summary>
        /// Gets the smart class object.
        /// </summary>
        public static ModelLightweightClass Class
            {
            get
                {
                // Creates the class with the horizontal rule base as parent and
                // LinElemToLinElemStartEndDistanceRule.Create as factory, then adds two option
                // properties and one boolean property.
                if (m_class == null)
                    {
                    // Create the class
                    m_class = ModelLightweightClass.Create<LinElemToLinElemStartEndDistanceRule> (CLASS_LinElemToLinElemStartEndDistanceRule, ECBaseLinElemHorizontalRuleBinder.Class, LinElemToLinElemStartEndDistanceRule.Create);

                    //
                    // Property
                    //
                    LightweightOptionType lightweightOptionType = new LightweightOptionType (GetOptionDelegate, SetOptionDelegate);

                    // StartDistanceMethod and EndDistanceMethod share lightweightOptionType; the
                    // index stored with each property decides which rule member the delegates read
                    // or write.
                    PropertyIndex propertyIndex = PropertyIndex.StartDistanceMethod;

                    LightweightProperty LightweightProperty = new LightweightProperty (PROP_LinElemToLinElemStartEndDistanceRule_StartDistanceMethod, lightweightOptionType, propertyIndex);
                    m_class.Add (LightweightProperty);
                    //
                    // Property
                    //
                    propertyIndex = PropertyIndex.EndDistanceMethod;

                    LightweightProperty = new LightweightProperty (PROP_LinElemToLinElemStartEndDistanceRule_EndDistanceMethod, lightweightOptionType, propertyIndex);

                    m_class.Add (LightweightProperty);

                    //
                    // Property
                    //
                    LightweightBooleanType lightweightBooleanType = new LightweightBooleanType (GetBoolDelegate, SetBoolDelegate);

                    // CopyStationing is a plain bool, so it uses LightweightBooleanType, whose
                    // getter returns the value directly instead of through an out parameter.
                    propertyIndex = PropertyIndex.CopyStationing;

                    LightweightProperty = new LightweightProperty (PROP_LinElemToLinElemStartEndDistanceRule_CopyStationing, lightweightBooleanType, propertyIndex);

                    m_class.Add (LightweightProperty);
                    }

                return m_class;
                }
            }

        /// <summary>
        /// Switches on the boxed index: 0 returns the start distance method's handle, 1 returns the
        /// end's, and any other value sets the out handle to null. A non-matching instance type
        /// makes the as cast null, and the member access then throws.
        /// </summary>
        public static void GetOptionDelegate (out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue)
            {
            switch ((PropertyIndex) propertyData)
                {
                case PropertyIndex.StartDistanceMethod:
                    {
                    // Get the option entry handle
                    var distanceMethod = (instanceData as LinElemToLinElemStartEndDistanceRule).StartDistanceMethod;

                    optionEntryHandle = distanceMethod.OptionEntryHandle;

                    break;
                    }

                case PropertyIndex.EndDistanceMethod:
                    {
                    // Get the option entry handle
                    var distanceMethod = (instanceData as LinElemToLinElemStartEndDistanceRule).EndDistanceMethod;

                    optionEntryHandle = distanceMethod.OptionEntryHandle;

                    break;
                    }

                default:
                    optionEntryHandle = null;
                    break;
                }
            }

        /// <summary>
        /// Wraps the incoming handle in a new OptionEntry&lt;DistanceDefinitionMethod&gt; and
        /// assigns it to the start or end member; with no default case, other indices change
        /// nothing.
        /// </summary>
        public static void SetOptionDelegate (Object instanceData, Object propertyData, int arrayIndex, IECPropertyValue propValue, OptionEntryHandle value)
            {
            switch ((PropertyIndex) propertyData)
                {
                case PropertyIndex.StartDistanceMethod:
                    (instanceData as LinElemToLinElemStartEndDistanceRule).StartDistanceMethod = new OptionEntry<DistanceDefinitionMethod> (value);
                    break;

                case PropertyIndex.EndDistanceMethod:
                    (instanceData as LinElemToLinElemStartEndDistanceRule).EndDistanceMethod = new OptionEntry<DistanceDefinitionMethod> (value);
                    break;
                }
            }

        /// <summary>
        /// Returns the rule's CopyStationing flag for index 2; any other index reads as false.
        /// </summary>
        private static bool GetBoolDelegate (Object instanceData, Object propertyData, int arrayIndex, IECPropertyValue propVal)
            {
            if ((int) propertyData == (int) PropertyIndex.CopyStationing)
                return (instanceData as LinElemToLinElemStartEndDistanceRule).CopyStationing;
            else
                return false;
            }

        /// <summary>
        /// Writes CopyStationing only for index 2; other indices are ignored.
        /// </summary>
        private static void SetBoolDelegate (Object instanceData, Object propertyData, int arrayIndex, IECPropertyValue propVal, bool value)
            {
            if ((int) propertyData == (int) PropertyIndex.CopyStationing)
                (instanceData as LinElemToLinElemStartEndDistanceRule).CopyStationing = value;
            }

        #endregion
        }

    /// <summary>
    /// class to bind a linestring that tracks another linestring element to the ec schema
    /// </summary>
    public class ECLinElemByLinEnt3dRuleBinder
        {
        #region Class

        /// <summary>
        /// EC class name only; this binder registers no properties of its own.
        /// </summary>
        private const string CLASS_LinElemByLinEnt3dRule = "LinElemByLinEnt3dRule";

        private static ModelLightweightClass m_class; // = null

        /// <summary>
        /// Gets the smart class object.
        /// </summary>
        public static ModelLightweightClass Class
            {
            get
                {
                // Built once with the horizontal rule base as parent and
                // LinElemByLinEnt3dRule.Create as factory; no properties are added here.
                if (m_class == null)
                    {
                    // Create the class
                    m_class = ModelLightweightClass.Create<LinElemByLinEnt3dRule> (CLASS_LinElemByLinEnt3dRule, ECBaseLinElemHorizontalRuleBinder.Class, LinElemByLinEnt3dRule.Create);
                    }

                return m_class;
                }
            }
        #endregion
        }

    /// <summary>
    /// class to bind a 3d linestring range constrained by distances that tracks another 3d linestring element to the ec schema
    /// </summary>
    public class ECLinEnt3dByLinEnt3dRangeRuleBinder
        {
        #region Class
        /// <summary>
        /// EC class and property names for LinEnt3dByLinEnt3dRangeRule.
        /// </summary>
        private const string CLASS_LinEnt3dByLinEnt3dRangeRule = "LinEnt3dByLinEnt3dRangeRule";
        private const string PROP_LinEnt3dByLinEnt3dRangeRule_StartDistanceMethod = "StartDistanceMethod";
        private const string PROP_LinEnt3dByLinEnt3dRangeRule_EndDistanceMethod = "EndDistanceMethod";

        /// <summary>
        /// The delegates compare propertyData against these exact values, so only 5 and 6 select a
        /// member; any other boxed value falls to the default case.
        /// </summary>
        private enum PropertyIndex
            {
            StartDistanceMethod = 5,
            EndDistanceMethod = 6,
            }

        private static ModelLightweightClass m_class; // = null
        /// <summary>
        /// Gets the smart class object.
        /// </summary>
        public static ModelLightweightClass Class
            {
            get
                {
                // The parent is ECBaseLinEnt3dRuleBinder.Class rather than the horizontal base.
                // After the two option properties, the same block passes SetObjectHolder and
                // GetObjectHolder to SetObjectHolderDelegates.
                if (m_class == null)
                    {
                    // Create the class
                    m_class = ModelLightweightClass.Create<LinEnt3dByLinEnt3dRangeRule> (CLASS_LinEnt3dByLinEnt3dRangeRule, ECBaseLinEnt3dRuleBinder.Class, LinEnt3dByLinEnt3dRangeRule.Create);
                    //
                    // Property
                    //
                    LightweightOptionType lightweightOptionType = new LightweightOptionType (GetOptionDelegate, SetOptionDelegate);

                    // StartDistanceMethod and EndDistanceMethod share one option type; the stored
                    // index (5 or 6) is what GetOptionDelegate and SetOptionDelegate switch on.
                    PropertyIndex propertyIndex = PropertyIndex.StartDistanceMethod;

                    LightweightProperty LightweightProperty = new LightweightProperty (PROP_LinEnt3dByLinEnt3dRangeRule_StartDistanceMethod, lightweightOptionType, propertyIndex);

                    m_class.Add (LightweightProperty);

                    //
                    // Property
                    //
                    propertyIndex = PropertyIndex.EndDistanceMethod;

                    LightweightProperty = new LightweightProperty (PROP_LinEnt3dByLinEnt3dRangeRule_EndDistanceMethod, lightweightOptionType, propertyIndex);

                    m_class.Add (LightweightProperty);

                    //
                    // set the object holder delegates
                    //
                    m_class.SetObjectHolderDelegates (SetObjectHolder, GetObjectHolder);
                    }

                return m_class;
                }
            }


        /// <summary>
        /// Same dispatch as the start/end distance binder, but on indices 5 and 6; other values
        /// give a null handle.
        /// </summary>
        public static void GetOptionDelegate (out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue)
            {
            switch ((PropertyIndex) propertyData)
                {
                case PropertyIndex.StartDistanceMethod:
                    {
                    // Get the option entry handle
                    var distanceMethod = (instanceData as LinEnt3dByLinEnt3dRangeRule).StartDistanceMethod;

                    optionEntryHandle = distanceMethod.OptionEntryHandle;

                    break;
                    }

                case PropertyIndex.EndDistanceMethod:
                    {
                    // Get the option entry handle
                    var distanceMethod = (instanceData as LinEnt3dByLinEnt3dRangeRule).EndDistanceMethod;

                    optionEntryHandle = distanceMethod.OptionEntryHandle;

                    break;
                    }

                default:
                    optionEntryHandle = null;
                    break;
                }
            }

        /// <summary>
        /// Replaces the start or end member with a new OptionEntry around the handle; with no
        /// default case, other indices are ignored.
        /// </summary>
        public static void SetOptionDelegate (Object instanceData, Object propertyData, int arrayIndex, IECPropertyValue propValue, OptionEntryHandle value)
            {
            switch ((PropertyIndex) propertyData)
                {
                case PropertyIndex.StartDistanceMethod:
                    (instanceData as LinEnt3dByLinEnt3dRangeRule).StartDistanceMethod = new OptionEntry<DistanceDefinitionMethod> (value);
                    break;

                case PropertyIndex.EndDistanceMethod:
                    (instanceData as LinEnt3dByLinEnt3dRangeRule).EndDistanceMethod = new OptionEntry<DistanceDefinitionMethod> (value);
                    break;
                }
            }


        /// <summary>
        /// Answers only the relationship whose class name matches the string, returning the rule's
        /// OwnerHolder; any other relationship gets null. The direct cast throws
        /// InvalidCastException for an instance of another type instead of yielding null.
        /// </summary>
        private static IObjectHolder GetObjectHolder (object instance, DirectedRelationship relation)
            {
            // Stays null; it is the result whenever the relationship name does not match.
            IObjectHolder holder = null;

            // Check if relationship is to get the distance definition
            if (relation.RelationshipClass.Name == "BaseCorridorElement__LinElemToLinElemStartEndDistanceRule_Partial")
                return ((LinEnt3dByLinEnt3dRangeRule) instance).OwnerHolder; // Get the object that hosts the linestring

            return holder;
            }

        /// <summary>
        /// Stores the holder as the rule's OwnerHolder for the same relationship name
        /// GetObjectHolder answers. Any other relationship trips Debug.Assert in debug builds and
        /// otherwise leaves OwnerHolder unchanged.
        /// </summary>
        private static void SetObjectHolder (object instance, DirectedRelationship relation, IObjectHolder holder)
            {
            if (relation.RelationshipClass.Name == "BaseCorridorElement__LinElemToLinElemStartEndDistanceRule_Partial")
                ((LinEnt3dByLinEnt3dRangeRule) instance).OwnerHolder = holder; // Set the object that hosts the linestring
            else
                System.Diagnostics.Debug.Assert (false); // relationship type not supported
            }
        #endregion
        }

    /// <summary>
    /// class to bind a linestring that tracks a corridor boundary to the ec schema
    /// </summary>
    public class ECLinEnt3dByCorridorBoundaryRuleBinder
        {
        #region Class

        /// <summary>
        /// EC class name only; no properties are registered for this rule.
        /// </summary>
        private const string CLASS_LinEnt3dByCorridorBoundaryRule = "LinEnt3dByCorridorBoundaryRule";

        private static ModelLightweightClass m_class; // = null

        /// <summary>
        /// Gets the smart class object.
        /// </summary>
        public static ModelLightweightClass Class
            {
            get
                {
                // Built once with the 3d linear entity base as parent and
                // LinEnt3dByCorridorBoundaryRule.Create as factory.
                if (m_class == null)
                    {
                    // Create the class
                    m_class = ModelLightweightClass.Create<LinEnt3dByCorridorBoundaryRule> (CLASS_LinEnt3dByCorridorBoundaryRule, ECBaseLinEnt3dRuleBinder.Class, LinEnt3dByCorridorBoundaryRule.Create);
                    }

                return m_class;
                }
            }
        #endregion
        }

    /// <summary>
    /// class to bind a 3d linestring that hugs a dtm element's convex hull perimeter to the ec schema
    /// </summary>
    public class ECLinEnt3dByDTMEntityHullRuleBinder
        {
        #region Class
        /// <summary>
        /// EC class name only; no properties are registered for this rule.
        /// </summary>
        private const string CLASS_LinEnt3dByDTMEntityHullRule = "LinEnt3dByDTMEntityHullRule";

        private static ModelLightweightClass m_class; // = null
        /// <summary>
        /// Gets the smart class object.
        /// </summary>
        public static ModelLightweightClass Class
            {
            get
                {
                // Built once with the 3d linear entity base as parent and
                // LinEnt3dByDTMEntityHullRule.Create as factory.
                if (m_class == null)
                    {
                    // Create the class
                    m_class = ModelLightweightClass.Create<LinEnt3dByDTMEntityHullRule> (CLASS_LinEnt3dByDTMEntityHullRule, ECBaseLinEnt3dRuleBinder.Class, LinEnt3dByDTMEntityHullRule.Create);
                    }

                return m_class;
                }
            }
        #endregion
        }

    /// <summary>
    /// class to bind a pnt2d rule that computes its z value by offsetting from the z value of the object that it tracks
    /// </summary>
    public sealed class ECPointEntity2dElevationByEntityOffsetRuleBinder
        {
        #region Class

        /// <summary>
        /// EC class name for PointEntity2dElevationByEntityOffsetRule; no properties are added.
        /// </summary>
        private const string CLASS_PointEntity2dElevationByEntityOffsetRule = "PointEntity2dElevationByEntityOffsetRule";

        private static ModelLightweightClass m_class; // = null

        /// <summary>
        /// Gets the smart class object.
        /// </summary>
        public static ModelLightweightClass Class
            {
            get
                {
                // The parent is ECClassBinder<ECEnhancedRuleBinder>.Class, not one of the
                // linear-geometry base binders used elsewhere in this document.
                if (m_class == null)
                    {
                    // Create the class
                    m_class = ModelLightweightClass.Create<PointEntity2dElevationByEntityOffsetRule> (CLASS_PointEntity2dElevationByEntityOffsetRule, ECClassBinder<ECEnhancedRuleBinder>.Class, PointEntity2dElevationByEntityOffsetRule.Create);
                    }
                return m_class;
                }
            }
        #endregion
        }

    /// <summary>
    /// base class binder to a 2d point equal spaced along Linear Entity
    /// </summary>
    public class ECBaseEqualSpacedPointRuleBinder
        {
        #region Class

        /// <summary>
        /// EC name under which BaseEqualSpacedPointRule is registered.
        /// </summary>
        private const string CLASS_BaseEqualSpacedPointRule = "EqualSpacedPointRule";
        private const string PROP_BaseEqualSpacedPointRule_ReverseStatus = "ReverseStatus";

        private enum PropertyIndex
            {
            ReverseStatus = 0
            }

        private static ModelLightweightClass m_class; // = null
        /// <summary>
        /// Gets the smart class object.
        /// </summary>
        public static ModelLightweightClass Class
            {
            get
                {
                // CreateAbstract receives no factory delegate, unlike the concrete binders; the
                // parent is ECBaseEntity2dRuleBinder.Class and no properties are added.
                if (m_class == null)
                    {
                    // Create the class
                    m_class = ModelLightweightClass.CreateAbstract<BaseEqualSpacedPointRule> (CLASS_BaseEqualSpacedPointRule, ECBaseEntity2dRuleBinder.Class);
                    }

                return m_class;
                }
            }
        #endregion
        }

    /// <summary>
    /// class to bind BaseTwoConstraintsRule to the ec schema
    /// </summary>
    public class ECBaseTwoConstraintsRuleBinder
        {
        #region Class

        /// <summary>
        /// EC class and property names for BaseTwoConstraintsRule.
        /// </summary>
        private const string CLASS_BaseTwoConstraintsRule = "BaseTwoConstraintsRule";
        private const string PROP_BaseTwoConstraintsRule_IntersectionProductSign = "IntersectionProductSign";

        private enum PropertyIndex
            {
            IntersectionProductSign = 0
            }

        private static ModelLightweightClass m_class; // = null
        /// <summary>
        /// Gets the smart class object.
        /// </summary>
        public static ModelLightweightClass Class
            {
            get
                {
                // Abstract class under ECBasePnt2dHorizontalRuleBinder.Class with one Int32
                // property, built once and cached.
                if (m_class == null)
                    {
                    // Create the class
                    m_class = ModelLightweightClass.CreateAbstract<BaseTwoConstraintsRule> (CLASS_BaseTwoConstraintsRule, ECBasePnt2dHorizontalRuleBinder.Class);

                    // One Int32 getter/setter pair; the index stored with the property routes
                    // calls to IntersectionProductSign.
                    var lightweightInt32Type = new LightweightInt32Type (GetIntDelegate, SetIntDelegate);
                    LightweightProperty LightweightProperty = null;
                    PropertyIndex index = PropertyIndex.IntersectionProductSign;
                    // Index 0 is boxed here and comes back as propertyData in GetIntDelegate and
                    // SetIntDelegate.
                    LightweightProperty = new LightweightProperty (PROP_BaseTwoConstraintsRule_IntersectionProductSign, lightweightInt32Type, index);
                    m_class.Add (LightweightProperty);
                    }

                return m_class;
                }
            }

        private static LWIsNullReturnValue PropertyNullDelegate (Object instanceData, object propertyData, Int32 arrayIndex, IECPropertyValue propVal)
            {
            return LWIsNullReturnValue.no;
            }

        /// <summary>
        /// Returns IntersectionProductSign for index 0 and 0 for any other index; the value is
        /// passed through as stored, with no check on its range.
        /// </summary>
        private static Int32 GetIntDelegate (Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal)
            {
            PropertyIndex propertyIndex = (PropertyIndex) propertyData;
            switch (propertyIndex)
                {
                case PropertyIndex.IntersectionProductSign:
                    return (instanceData as BaseTwoConstraintsRule).IntersectionProductSign;
                default:
                    return 0;
                }
            }

        /// <summary>
        /// Writes the value as given to IntersectionProductSign, with no range or sign check; other
        /// indices are ignored.
        /// </summary>
        private static void SetIntDelegate (Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal, Int32 value)
            {
            PropertyIndex propertyIndex = (PropertyIndex) propertyData;
            switch (propertyIndex)
                {
                case PropertyIndex.IntersectionProductSign:
                    (instanceData as BaseTwoConstraintsRule).IntersectionProductSign = value;
                    break;
                }
            }
        #endregion
        }

    }
