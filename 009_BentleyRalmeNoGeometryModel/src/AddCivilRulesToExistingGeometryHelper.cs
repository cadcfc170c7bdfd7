/*
 * Turns existing plan and profile geometry into persisted civil rules that reproduce it. Most
 * public entry points reach a CreateRulesInternal overload. That overload skips split intervals,
 * builds a creation context and dispatches on geometry type: a single element gets one rule, while
 * a complex is either rebuilt from its PI points or decomposed. Decomposition explodes the
 * components, groups their indices into constructor buckets, may merge fixed lines into a line
 * string, creates fixed entities before the free ones built from their neighbours, and wraps all
 * targets in one complex rule. Flags set by the factory methods steer factory use, PI creation,
 * complex preservation and ignore-shift marking.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
using Bentley.RalmeNo.LinearGeometry.Regression;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using G3DPoint_P3d = Bentley.GeometryNET.DPoint3d;
using Bentley.DgnPlatformNET;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel
    {
    /// <summary>Helper class for adding civil rules to existing geometry.</summary>
    public sealed class AddCivilRulesToExistingGeometryHelper
        {
        /// <summary>
        /// Models supplied by the public two-argument constructor. DoComplexSubLinearElements reads
        /// them. The other entry points take the civil model as an argument or derive the geometric
        /// model from the entity itself. The static factory methods and the copy constructor leave
        /// both fields null.
        /// </summary>
        private CivilModel m_civilModel;
        private GeometricModel m_geomModel;
        /// <summary>
        /// When true, ArcFromElementRule and FilletRule create their target entity through the
        /// context factory. When false, an entity is first created from the source arc and then
        /// handed to the rule.
        /// </summary>
        private bool m_useFactory;
        /// <summary>
        /// Enables the PI-based rebuild of plan complexes. CreateRulesInternal uses it only
        /// together with a non-null PISequence and a passing CheckContinuity.
        /// </summary>
        private bool m_createHAByPI;
        /// <summary>
        /// When false, a plan complex whose decomposition yields exactly one line-string entity is
        /// written back as plain geometry on the base entity instead of receiving a complex rule.
        /// </summary>
        private bool m_preserveComplexState;
        /// <summary>
        /// Read by CreateInTwoDSpace. While the flag is set, every point entry created there is
        /// marked to ignore shift on its next persist.
        /// </summary>
        private bool m_ignoreShiftOnNextPersist;

        /// <summary>
        /// Defaults: no factory use, no PI-based plan creation, complex state preserved.
        /// </summary>
        public static AddCivilRulesToExistingGeometryHelper CreateDefault()
            {
            return new AddCivilRulesToExistingGeometryHelper(false, false, true);
            }
        /// <summary>
        /// The caller chooses factory use and PI-based plan creation; complex state is preserved.
        /// </summary>
        public static AddCivilRulesToExistingGeometryHelper Create(bool useFactory, bool createHAByPI)
            {
            return new AddCivilRulesToExistingGeometryHelper(useFactory, createHAByPI, true);
            }
        /// <summary>
        /// As CreateDefault but without complex preservation, so a complex that reduces to a single
        /// line string is stored as plain line-string geometry rather than under a complex rule.
        /// </summary>
        public static AddCivilRulesToExistingGeometryHelper CreateForImport()
            {
            return new AddCivilRulesToExistingGeometryHelper(false, false, false);
            }
        /// <summary>
        /// Switch for the profile PI rebuild. No member assigns it after its initializer, and the
        /// initializer runs in every constructor, so every profile complex is tested with
        /// IsProfilePIBased.
        /// </summary>
        bool m_createProfileByPI = true;
        /// <summary>
        /// Controls two things: whether runs of fixed profile lines are merged into a
        /// ProfileLineString, and whether IsVerticalOkayToRule applies its lines-only test. Changed
        /// through SetMergeProfileLinesToProfileLineString.
        /// </summary>
        bool m_mergeProfileLinesToProfileLineString = true;
        private AddCivilRulesToExistingGeometryHelper()
            {
            }
        /// <summary>
        /// Copies the five option flags from another helper; the two model fields stay null.
        /// RuleLinearEntity uses this for its profile ignore-shift clone. That path takes the civil
        /// model as an argument and does not read the fields.
        /// </summary>
        private AddCivilRulesToExistingGeometryHelper(AddCivilRulesToExistingGeometryHelper template)
            {
            m_useFactory = template.m_useFactory;
            m_createHAByPI = template.m_createHAByPI;
            m_preserveComplexState = template.m_preserveComplexState;
            m_ignoreShiftOnNextPersist = template.m_ignoreShiftOnNextPersist;
            m_mergeProfileLinesToProfileLineString = template.m_mergeProfileLinesToProfileLineString;
            }
        private AddCivilRulesToExistingGeometryHelper(bool useFactory)
            : this()
            {
            m_useFactory = useFactory;
            }

        /// <summary>
        /// Used by the three static factory methods. It stores factory use through the chained
        /// constructor, then the PI and preservation flags.
        /// </summary>
        private AddCivilRulesToExistingGeometryHelper(bool useFactory, bool createHAByPI, bool preserveComplexState)
            : this(useFactory)
            {
            this.m_createHAByPI = createHAByPI;
            this.m_preserveComplexState = preserveComplexState;
            }

        /// <summary>Initializes a new instance of the AddCivilRulesToExistingGeometryHelper class.</summary>
        /// <param name="civilModel">The owning civil model.</param>
        public AddCivilRulesToExistingGeometryHelper(CivilModel civilModel, GeometricModel geoModel)
            : this()
            {
            // Factory use, PI-based plan creation, complex preservation and ignore-shift all stay
            // off here. Profile PI creation and profile line merging stay on through their field
            // initializers.
            m_civilModel = civilModel;
            this.m_geomModel = geoModel;
            }

        /// <summary>
        /// Angular tolerances in radians. The smaller one decides whether a joint is fully
        /// tangential, which suppresses the correction notice. The larger one serves for ordinary
        /// tangency, full-circle detection and the plan PI continuity test, and is multiplied by
        /// 100 when a spiral takes part in the joint.
        /// </summary>
        private static readonly double s_noSignificantAngularTolerance = 0.0000000484813681109536;
        private static readonly double s_angularTolerance = 0.00000121203420277384;
        /// <summary>
        /// Profile tolerances. The point tolerance is used by the profile PI test and by the
        /// profile bucket builder when deciding whether two components connect. The slope tolerance
        /// is used only by the PI test.
        /// </summary>
        private static readonly double s_profilePointToPointTolerance = 0.01;
        private static readonly double s_profileSlopeTolerance = 0.01;

        /// <summary>Determines whether preferSpiralParameter is true or false.</summary>
        public static bool PreferSpiralParameter()
            {
            // True only when the configuration variable is defined and set true. Transition
            // builders then describe a non-Bess spiral by its constant. Otherwise they use its
            // length, or Xs for a Bess single spiral.
            return ConfigurationManager.IsVariableDefinedAndTrue("CIVIL_RULES_PREFER_SPIRALPARAMETER");
            }

        /// <summary>Do complex sub-linear elements.</summary>
        /// <param name="objectSpace">The object space.</param>
        /// <param name="iEntityFactory">The iEntityFactory for creating sub-linear entities.</param>
        /// <param name="linearEntity2d">The linearEntity2d.</param>
        /// <param name="activateRule">Should the rule be activated.</param>
        /// <param name="compDirections"> [output] The comp directions.</param>
        /// <returns>A LinearEntity2dInPlan[] containing the complex sub-linear element.</returns>
        public LinearEntity2dInPlan[] DoComplexSubLinearElements(IObjectTracker objectSpace, ILinearEntity2dFactory iEntityFactory, LinearEntity2dInPlan linearEntity2d, bool activateRule, bool relaxFlag, out ComplexRuleEntry.DirectionEnum[] compDirections)
            {
            // Requires a helper made by the two-argument constructor, because the plan space comes
            // from m_geomModel, which the factory methods leave null. The context receives the
            // negation of activateRule, as in the BuildRuleFromGeometry overloads. The decomposed
            // entities are returned without being wrapped in a complex rule.
            PlanCreationContext context = new PlanCreationContext(objectSpace, m_civilModel, m_geomModel.PlanSpace, iEntityFactory, !activateRule);
            return this.DoLinearComplexSubLinearElements(context, linearEntity2d, relaxFlag, out compDirections);
            }
        SnapPointAssociatorWrapper SnapPointAssociator
            {
            get
                {
                // Each access returns a fresh wrapper that holds only a reference to this helper.
                return new SnapPointAssociatorWrapper(this);
                }
            }
        /// <summary>Creates and persists a rule based on the input linearEntity2d.</summary>
        /// <param name="objectSpace">The object space.</param>
        /// <param name="civilModel">The owning Civil model.</param>
        /// <param name="iEntityFactory">The iEntityFactory.</param>
        /// <param name="linearEntity2d">The linearEntity2d.</param>
        /// <param name="activateRule">Should the created rules be activated.</param>
        /// <param name="componentDirections"> [output] The component directions.</param>
        /// <returns>A BaseLinearEntity2dRule.</returns>
        public BaseLinearEntity2dRule BuildRuleFromGeometry(IObjectTracker objectSpace, CivilModel civilModel, ILinearEntity2dFactory iEntityFactory, LinearEntity2dInPlan linearEntity2d, bool activateRule, out ComplexRuleEntry.DirectionEnum[] componentDirections)
            {
            // The four public overloads negate activateRule before passing it on, and the context
            // turns the received value into RuleState. So a true activateRule here reaches the
            // context as false and yields RuleState.Deactivate. Overloads without relaxFlag pass
            // false for it.
            return CreateRulesInternal(objectSpace, civilModel, iEntityFactory, linearEntity2d, !activateRule, false, out componentDirections);
            }

        public BaseLinearEntity2dRule BuildRuleFromGeometry(IObjectTracker objectSpace, CivilModel civilModel, ILinearEntity2dFactory iEntityFactory, LinearEntity2dInPlan linearEntity2d, bool activateRule, bool relaxFlag, out ComplexRuleEntry.DirectionEnum[] componentDirections)
            {
            return CreateRulesInternal(objectSpace, civilModel, iEntityFactory, linearEntity2d, !activateRule, relaxFlag, out componentDirections);
            }

        /// <summary>Creates and persists a rule based on the input linearEntity2d.</summary>
        /// <param name="objectSpace">The object space.</param>
        /// <param name="civilModel">The owning Civil model.</param>
        /// <param name="iEntityFactory">The profile entity factory.</param>
        /// <param name="linearEntity2d">The profile to be ruled.</param>
        /// <param name="activateRule">Should the created rules be activated.</param>
        /// <param name="componentDirections"> [output] The component directions.</param>
        /// <returns>A BaseLinearEntity2dRule.</returns>
        public BaseLinearEntity2dRule BuildRuleFromGeometry(IObjectTracker objectSpace, CivilModel civilModel, BaseProfileEntityFactory iEntityFactory, ProfileEntity linearEntity2d, bool activateRule, out ComplexRuleEntry.DirectionEnum[] componentDirections)
            {
            return CreateRulesInternal(objectSpace, civilModel, iEntityFactory, linearEntity2d, !activateRule,false, out componentDirections);
            }

        public BaseLinearEntity2dRule BuildRuleFromGeometry(IObjectTracker objectSpace, CivilModel civilModel, BaseProfileEntityFactory iEntityFactory, ProfileEntity linearEntity2d, bool activateRule, bool relaxFlag, out ComplexRuleEntry.DirectionEnum[] componentDirections)
            {
            return CreateRulesInternal(objectSpace, civilModel, iEntityFactory, linearEntity2d, !activateRule, relaxFlag, out componentDirections);
            }

        /// <summary>
        /// When the given entity is an interval of a base entity, the rule is attached to the base;
        /// otherwise to the entity itself. A base of another type makes the cast return null.
        /// </summary>
        private LinearEntity2dInPlan GetBaseIfInterval(LinearEntity2dInPlan linearEntity2d)
            {
            if (linearEntity2d.BaseLinearEntity2d == null)
                return linearEntity2d;

            return linearEntity2d.BaseLinearEntity2d as LinearEntity2dInPlan;
            }

        /// <summary>
        /// Profile counterpart of the plan overload, with the same choice and the same null result
        /// for a base of another type.
        /// </summary>
        private ProfileEntity GetBaseIfInterval(ProfileEntity linearEntity2d)
            {
            if (linearEntity2d.BaseLinearEntity2d == null)
                return linearEntity2d;

            return linearEntity2d.BaseLinearEntity2d as ProfileEntity;
            }

        /// <summary>
        /// Plan dispatcher. A complex is rebuilt from PIs or decomposed into component entities,
        /// which are then wrapped in a complex rule. Lines, line strings and arcs are ruled
        /// directly. Returns null for split intervals, for a complex written back as a plain line
        /// string, when decomposition declines the complex, and for other geometry types.
        /// </summary>
        private BaseLinearEntity2dRule CreateRulesInternal(IObjectTracker objectSpace, CivilModel civilModel, ILinearEntity2dFactory iEntityFactory, LinearEntity2dInPlan linearEntity2d, bool activateRule, bool relaxFlag, out ComplexRuleEntry.DirectionEnum[] componentDirections)
            {
            LinearEntity2dInPlan[] lcstr = null;
            componentDirections = null;

            // An interval whose base is split into more than one interval is skipped: the result
            // is null and nothing is changed. A base with a single interval is ruled through that
            // interval.
            if (linearEntity2d.BaseLinearEntity2d != null && linearEntity2d.BaseLinearEntity2d.IntervalsCount > 1)
                return null;

            GeometricModel geoModel = linearEntity2d.GeometricSpace.GeometricModel;
            BaseLinearEntity2dRule civilRule = null;
            if (geoModel == null) // this will happen if the we are ruling an inerval of an unruled element
                geoModel = civilModel.GetOrCreateDataSetModel(objectSpace, GeometricModel.GetFactory(), true);
            // If neither the entity's space nor the civil model yields a geometric model, the call
            // fails here instead of running without a plan space.
            if (geoModel == null)
                throw new Exception("Was not able to create geometric model");

            PlanCreationContext context = new PlanCreationContext(objectSpace, civilModel, geoModel.PlanSpace, iEntityFactory, activateRule);
            // The entity is flagged before any rule is made, including on paths that later return
            // null.
            linearEntity2d.SetRequiresCivilHandler(true);

            if (linearEntity2d.Geometry is LinearComplex)
                {
                bool correctionOfTangent = false;
                bool decomposePI = true;
                // The sequence is built for every complex but used only when PI creation is
                // enabled. Create returns null unless the components form lines joined by groups
                // of arcs and spirals, with a non-curve at each end.
                AddCivilRulesToExistingGeometryHelper.PISequence piSeq = AddCivilRulesToExistingGeometryHelper.PISequence.Create(linearEntity2d.Geometry as LinearComplex, context.ObjectSpace, context.PlanSpace);
                // The PI path also needs every joint connected within the default point tolerance
                // and tangent within s_angularTolerance. A kink accepted only by that looser
                // tolerance still qualifies, and triggers one status message about the tangent
                // correction.
                if (m_createHAByPI && piSeq != null &&
                    CheckContinuity(linearEntity2d, Helpers.DefaultPointToPointTolerance, s_angularTolerance, out correctionOfTangent))
                    {
                    // decomposePI false tells the complex rule to use the PI-built entities as
                    // they are, without splitting them into intervals.
                    decomposePI = false;
                    if (correctionOfTangent)
                        NotificationManager.OutputStatusMessage(StringLocalizer.Instance.GetLocalizedString("CorrectionOfTangentHasBeenDoneForPICreation"));
                    lcstr = piSeq.BuildComplexWithRuledEntities();
                    }
                else
                    lcstr = DoLinearComplexSubLinearElements(context, linearEntity2d, relaxFlag, out componentDirections);

                if (lcstr != null)
                    {
                        // When writing the tcm to dims we need to not lose the state
                        // of the complex from a user perperctive. There are exceptions to this
                        // and the base Load complex routines will handle those cases. For complexes
                        //  that we derive rules from geometry, we want to preserve the complex.
                    if (m_preserveComplexState || lcstr.Length != 1 || !(lcstr[0].Geometry is LineString))
                        civilRule = DoLinearComplexFromSubLinearElementList(context, GetBaseIfInterval(linearEntity2d), lcstr, componentDirections, decomposePI);
                    else
                        {
                        // Reached when complex state is not preserved and decomposition produced a
                        // single line-string entity. The base entity takes that entity's geometry,
                        // the change is persisted, and no rule is returned.
                        GetBaseIfInterval(linearEntity2d).AssignGeometry(lcstr[0].BaseGeometry);
                        objectSpace.PersistChanges(linearEntity2d);
                        return null;
                        }
                    }
                }

            // These checks also run after the complex branch. A LinearComplex matches none of
            // them, so the complex result stays. Any other geometry type leaves the result null.
            if (linearEntity2d.Geometry is Line)
                civilRule = DoLineRule(context, linearEntity2d);
            else if (linearEntity2d.Geometry is LineString)
                civilRule = DoLineStringRule(context, linearEntity2d);
            else if (linearEntity2d.Geometry is CircularArc)
                civilRule = DoCircleRule(context, linearEntity2d);

            return civilRule;
            }

        /// <summary>
        /// Profile dispatcher, parallel to the plan one. A complex is rebuilt from its vertical PIs
        /// or decomposed. Single lines, curves and line strings are ruled directly, and split
        /// intervals return null. No geometric model is resolved here.
        /// </summary>
        private BaseLinearEntity2dRule CreateRulesInternal(IObjectTracker objectSpace, CivilModel civilModel, BaseProfileEntityFactory iEntityFactory, ProfileEntity linearEntity2d, bool activateRule, bool relaxFlag, out ComplexRuleEntry.DirectionEnum[] componentDirections)
            {
            ProfileEntity[] lcstr = null;
            componentDirections = null;
            if (linearEntity2d.BaseLinearEntity2d != null && linearEntity2d.BaseLinearEntity2d.IntervalsCount > 1)
                return null;

            BaseLinearEntity2dRule civilRule = null;
            linearEntity2d.SetRequiresCivilHandler(true);
            // The section space is taken from the entity's own geometric space. An entity outside
            // a LongSectionSpace passes a null space to every builder below.
            ProfileCreationContext context = new ProfileCreationContext(objectSpace, civilModel, linearEntity2d.GeometricSpace as LongSectionSpace, iEntityFactory, activateRule);
            if (linearEntity2d.Geometry is ProfileComplex)
                {
                bool correctionOfTangent = false;
                bool decomposePC = true;
                // A complex qualifies for the PI rebuild when it has at least two components and
                // no two adjacent circular arcs or parabolas. Every joint must also be connected
                // and slope-continuous within the profile tolerances. Slopes accepted only by the
                // looser tolerance trigger one status message.
                if (m_createProfileByPI && AddCivilRulesToExistingGeometryHelper.IsProfilePIBased(linearEntity2d, s_profilePointToPointTolerance, s_profileSlopeTolerance, out correctionOfTangent))
                    {
                    decomposePC = false;
                    if (correctionOfTangent)
                        NotificationManager.OutputStatusMessage(StringLocalizer.Instance.GetLocalizedString("CorrectionOfTangentHasBeenDoneForPICreation"));
                    // The PI rebuild persists its own complex rule. Its entities are then bound to
                    // the base entity by a second complex rule, without interval expansion because
                    // decomposePC is false.
                    lcstr = DoProfileComplexSubProfileElementsAlternate(context, linearEntity2d, relaxFlag);
                    }
                else
                    lcstr = DoProfileComplexSubProfileElements(context, linearEntity2d, relaxFlag, out componentDirections);
                if (lcstr != null)
                    {
                    // Decomposed entities that have intervals are replaced by those intervals in
                    // the complex rule.
                    civilRule = DoProfileComplexFromSubProfileElementList(context, GetBaseIfInterval(linearEntity2d), lcstr, decomposePC);
                    }
                }

            else if (linearEntity2d.Geometry is ProfileLine)
                civilRule = DoProfileLine(context, linearEntity2d);
            else if ((linearEntity2d.Geometry is ProfileParabola) || (linearEntity2d.Geometry is ProfileCircularArc))
                civilRule = DoProfileCurve(context, linearEntity2d);
            else if (linearEntity2d.Geometry is ProfileLineString)
                civilRule = DoProfileLineString(context, linearEntity2d);

            return civilRule;
            }

        /// <summary>
        /// Builds a line rule between the geometry's end points, targeting the base entity. The
        /// builder has already persisted the rule, so the state set afterwards needs a second
        /// persist.
        /// </summary>
        private BaseLinearEntity2dRule DoLineRule(PlanCreationContext context, LinearEntity2dInPlan linearEntity2d)
            {
            BaseLinElemHorizontalRule civilRule = PersistLineRule(context, linearEntity2d.Geometry.StartPoint.Coordinates, linearEntity2d.Geometry.EndPoint.Coordinates, null, null, null, GetBaseIfInterval(linearEntity2d));
            civilRule.RuleState = context.RuleState;
            context.ObjectSpace.PersistChanges(civilRule);
            return civilRule;
            }

        /// <summary>
        /// With no back element and no snap, PersistCircularArcRule takes its standalone branch: a
        /// placed full circle, or an arc through two points with a sweep.
        /// </summary>
        private BaseLinearEntity2dRule DoCircleRule(PlanCreationContext context, LinearEntity2dInPlan linearEntity2d)
            {
            Bentley.RalmeNo.LinearGeometry.CircularArc circle = linearEntity2d.Geometry as Bentley.RalmeNo.LinearGeometry.CircularArc;

            BaseLinElemHorizontalRule civilRule = PersistCircularArcRule(context, circle, null, null, null, GetBaseIfInterval(linearEntity2d));
            civilRule.RuleState = context.RuleState;
            context.ObjectSpace.PersistChanges(civilRule);
            return civilRule;
            }

        /// <summary>
        /// Every segment becomes a line rule snapped to the previous segment, and the pieces form a
        /// complex rule on the base entity. The state is applied inside
        /// DoLinearComplexFromSubLinearElementList, to the complex and to each segment rule.
        /// </summary>
        private BaseLinearEntity2dRule DoLineStringRule(PlanCreationContext context, LinearEntity2dInPlan linearEntity2d)
            {
            BaseLinElemHorizontalRule civilRule = this.PersistLineStringRule(context, linearEntity2d.Geometry as LineString, null, null, GetBaseIfInterval(linearEntity2d));
            return civilRule;
            }

        /// <summary>
        /// The rule spans the element's end points and targets the base entity. The state is set
        /// after creation and persisted again.
        /// </summary>
        private BaseLinearEntity2dRule DoProfileLine(ProfileCreationContext context, ProfileEntity linearEntity2d)
            {
            ProfileLine el = linearEntity2d.Geometry as ProfileLine;
            BaseProfileEntityRule civilRule = PersistProfileLineRule(context, el.StartPoint.Coordinates, el.EndPoint.Coordinates, null, null, GetBaseIfInterval(linearEntity2d));
            civilRule.RuleState = context.RuleState;
            context.ObjectSpace.PersistChanges(civilRule);
            return civilRule;
            }

        /// <summary>
        /// Called without a back element, so PersistProfileCurveRule builds a two-through-points
        /// curve rule on the base entity for both parabolas and arcs.
        /// </summary>
        private BaseLinearEntity2dRule DoProfileCurve(ProfileCreationContext context, ProfileEntity linearEntity2d)
            {
            ProfileElement curve = linearEntity2d.Geometry as ProfileElement;
            BaseProfileEntityRule civilRule = this.PersistProfileCurveRule(context, curve, null, null, GetBaseIfInterval(linearEntity2d));
            civilRule.RuleState = context.RuleState;
            context.ObjectSpace.PersistChanges(civilRule);
            return civilRule;
            }

        /// <summary>
        /// Each segment becomes a profile line rule snapped to the previous one. The complex rule
        /// over the segments is bound to the base entity, then given the context's state and
        /// persisted.
        /// </summary>
        private BaseLinearEntity2dRule DoProfileLineString(ProfileCreationContext context, ProfileEntity linearEntity2d)
            {
            BaseProfileEntityRule civilRule = this.PersistProfileLineStringRule(context, linearEntity2d.Geometry as ProfileLineString, null, GetBaseIfInterval(linearEntity2d));
            if (civilRule != null)
                {
                civilRule.RuleState = context.RuleState;
                context.ObjectSpace.PersistChanges(civilRule);
                }
            return civilRule;
            }

        /// <summary>
        /// Decomposes a plan complex into ruled component entities and returns them with their
        /// complex directions, in the same order. When IsHorizontalOkayToRule rejects the complex,
        /// both the array and the directions are null.
        /// </summary>
        private LinearEntity2dInPlan[] DoLinearComplexSubLinearElements(PlanCreationContext context, LinearEntity2dInPlan linearEntity2d, bool relaxFlag, out ComplexRuleEntry.DirectionEnum[] compDirections)
            {
            compDirections = null;
            // Rejected exactly when the complex consists only of spirals, an empty complex
            // included. The name and relaxFlag arguments do not change this outcome.
            if (!IsHorizontalOkayToRule(linearEntity2d, linearEntity2d.Name, relaxFlag))
                return null;

            Bentley.RalmeNo.LinearGeometry.LinearComplex temp = linearEntity2d.Geometry as Bentley.RalmeNo.LinearGeometry.LinearComplex;

            // Components pass through LinearComplex.Create1 with the point tolerance and are read
            // back from the resulting complex. If Create1 returns null, the input order is kept.
            Bentley.RalmeNo.LinearGeometry.LinearElement[] subs = OrientComponents(temp.GetNestedSubLinearElements());

            // Line strings are exploded into single lines, and components shorter than the point
            // tolerance are dropped. Collinear lines are not merged, because the flag passed is
            // false.
            subs = ExplodeLinestringAndFilterOutNullLengthAndOrientComponent(subs, false);
            // Each bucket names the rule type to build and the component indices it covers, one of
            // them marked as main.
            List<ComplexComponentConstructorBucket> lcstr = this.GetPlanContructorList(subs);

                { // only enter if there is only lines and no complex fillets
                bool exclusivelySimple = true;

                foreach (var bucket in lcstr)
                    {
                    exclusivelySimple = exclusivelySimple && ((bucket.IsLine) && (bucket.IsFix));
                    if (!exclusivelySimple)
                        break;
                    }
                // Merging applies only when the bucket class reports every bucket as a fixed line.
                // A single bucket of another kind keeps all lines as separate rules.
                if (exclusivelySimple)
                    {
                    lcstr = this.MergeLinesToLineString(context.LinearEntity2dFactory, lcstr, subs);
                    }
                }

            // Fixed entities must exist first. The free pass builds its rules from the target
            // entities of neighbouring buckets, and the fixed pass snaps each start to the
            // preceding fixed target.
            this.ProcessFixEntityForPlan(context, lcstr, subs);
            this.ProcessFreeEntityForPlan(context, lcstr, subs);

            // Entities and directions are collected in bucket order, so index k of both arrays
            // describes the same complex member.
            List<LinearEntity2dInPlan> lcstr2 = new List<LinearEntity2dInPlan>(lcstr.Count);
            List<ComplexRuleEntry.DirectionEnum> directions = new List<ComplexRuleEntry.DirectionEnum>(lcstr.Count);
            foreach (ComplexComponentConstructorBucket element in lcstr)
                {
                lcstr2.Add(element.TargetEntity as LinearEntity2dInPlan);
                directions.Add(element.TargetDirection);
                }

            compDirections = directions.ToArray();
            return lcstr2.ToArray();
            }

        /// <summary>
        /// Binds the given entities, in order, to linearEntity2d through one complex rule. With
        /// switchToIntervals set, an entity that has intervals contributes each interval instead of
        /// itself. Without given directions every member is Forward; given directions are copied as
        /// they are.
        /// </summary>
        private ComplexLinElemToLinearEntity2dRule DoLinearComplexFromSubLinearElementList(PlanCreationContext context, LinearEntity2dInPlan linearEntity2d, LinearEntity2dInPlan[] sourceEntityList, ComplexRuleEntry.DirectionEnum[] sourceEntityDirection, bool switchToIntervals)
            {
            List<ComplexRuleEntry.DirectionEnum> compDirections = sourceEntityDirection != null ? new List<ComplexRuleEntry.DirectionEnum>(sourceEntityDirection) : new List<ComplexRuleEntry.DirectionEnum>(sourceEntityList.Length);
            List<LinearEntity2dInPlan> elements = new List<LinearEntity2dInPlan>(sourceEntityList.Length);
            foreach (var i in sourceEntityList)
                {
                // The non-short-circuit & reads IntervalsCount even when switching is off. The
                // outcome is that of a logical and.
                if (i.IntervalsCount > 0 & switchToIntervals)
                    {
                    foreach (var j in i.Intervals)
                        {
                        elements.Add(j as LinearEntity2dInPlan);
                        if (sourceEntityDirection == null)
                            compDirections.Add(ComplexRuleEntry.DirectionEnum.Forward);
                        }
                    }
                else
                    {
                    elements.Add(i);
                    if (sourceEntityDirection == null)
                        compDirections.Add(ComplexRuleEntry.DirectionEnum.Forward);
                    }
                }
            // The rule is persisted once, then given the context's state. That state is copied to
            // each member's own rule, or, for an interval member, to its base entity's rule. Each
            // changed rule is persisted, and the complex is persisted again at the end.
            ComplexLinElemToLinearEntity2dRule civilRule = new ComplexLinElemToLinearEntity2dRule(context.CivilModel, elements, compDirections, linearEntity2d);
            if (civilRule != null)
                {
                context.ObjectSpace.PersistChanges(civilRule);
                civilRule.RuleState = context.RuleState;
                foreach (LinearEntity2dInPlan entity in civilRule.LinearEntity2dInPlanList)
                    {
                    if (entity.GeometricRule != null)
                        {
                        entity.GeometricRule.RuleState = civilRule.RuleState;
                        context.ObjectSpace.PersistChanges(entity.GeometricRule);
                        }
                    else if (entity.BaseLinearEntity2d != null && entity.BaseLinearEntity2d.GeometricRule != null)
                        {
                        entity.BaseLinearEntity2d.GeometricRule.RuleState = civilRule.RuleState;
                        context.ObjectSpace.PersistChanges(entity.BaseLinearEntity2d.GeometricRule);
                        }
                    }
                context.ObjectSpace.PersistChanges(civilRule);
                }
            return civilRule;
            }

        /// <summary>
        /// Affects later profile decompositions: both the merge step and the lines-only test in
        /// IsVerticalOkayToRule.
        /// </summary>
        public void SetMergeProfileLinesToProfileLineString(bool mergeProfileLinesToProfileLineString)
            {
            m_mergeProfileLinesToProfileLineString = mergeProfileLinesToProfileLineString;
            }

        /// <summary>
        /// Decomposes a profile complex into component entities and directions. It follows the plan
        /// decomposition but uses profile bucket types and has no null return for a rejected
        /// complex. The vertical check only decides whether rules are built.
        /// </summary>
        private ProfileEntity[] DoProfileComplexSubProfileElements(ProfileCreationContext context, ProfileEntity linearEntity2d, bool relaxFlag, out ComplexRuleEntry.DirectionEnum[] compDirections)
            {
            compDirections = null;

            // When merging is on and the complex holds only lines or line strings, this is true
            // only for a single line. Every other complex gives true.
            bool horizOkay = IsVerticalOkayToRule(linearEntity2d, linearEntity2d.Name, relaxFlag);

            ProfileComplex complex = linearEntity2d.Geometry as ProfileComplex;

            // Components are processed in increasing X. A complex whose start X exceeds its end X,
            // for example 500 against 100, is reversed before its components are read.
            if (complex.StartPoint.Coordinates.X > complex.EndPoint.Coordinates.X)
                complex.Reverse();

            ProfileElement[] lelements = complex.GetSubProfileElements();

            // Line strings are split into lines, short pieces are dropped, and each remaining
            // component is turned to run in increasing X.
            lelements = ExplodeProfileLinestringAndFilterOutNullLengthAndOrientComponent(lelements);

            List<ProfileComplexComponentConstructorBucket> lcstr = this.GetProfileContructorList(lelements);

            // Merging runs before the rule passes. A merged bucket already carries a persisted
            // line-string entity, so both passes skip it.
            if (m_mergeProfileLinesToProfileLineString)
                lcstr = this.MergeProfileLinesToProfileLineString(context, lcstr, lelements);

            List<ProfileEntity> lcstr2 = new List<ProfileEntity>(lcstr.Count);
            List<ComplexRuleEntry.DirectionEnum> directions = new List<ComplexRuleEntry.DirectionEnum>(lcstr.Count);

            // Rules are built only when the vertical check passes. Otherwise the buckets keep
            // whatever target entities merging assigned.
            if (horizOkay)
                {
                this.ProcessFixEntityForProfile(context, lcstr, lelements);
                this.ProcessFreeEntityForProfile(context, lcstr, lelements);
                }
            foreach (ProfileComplexComponentConstructorBucket element in lcstr)
                {
                lcstr2.Add(element.TargetEntity);
                directions.Add(element.TargetDirection);
                }
            compDirections = directions.ToArray();
            return lcstr2.ToArray();
            }

        /// <summary>
        /// Recreates each entry's value as a point entry in the given space and wraps it in a
        /// holder tied to the controller. The PI helpers are seeded with the resulting list.
        /// </summary>
        private static List<MyNUnitEntryHolder> CreatePointHolderEntries(PointEntry[] pointEntries, TwoDSpace twoDSpace, GeometricRuleController controller)
            {
            var phEntries = new List<MyNUnitEntryHolder>();

            foreach (var p in pointEntries)
                {
                var pt = p.Value;
                phEntries.Add(new MyNUnitEntryHolder(PointEntry.CreateInTwoDSpace(twoDSpace, pt), controller));
                }

            return phEntries;
            }
        /// <summary>
        /// Forwards to the PointEntryHolder constructor with the third argument fixed to false, and
        /// adds nothing else.
        /// </summary>
        public class MyNUnitEntryHolder : PointEntryHolder
            {
            internal MyNUnitEntryHolder(PointEntry pointEntry, GeometricRuleController ctrl)
                : base(pointEntry, ctrl, false)
                {
                }
            }
        /// <summary>
        /// Rebuilds a profile complex from its vertical PIs. The points are collected, a
        /// ComplexVPIHelper is seeded with the first two, and the rest are fed in with curve
        /// parameters. Returns the entities of the resulting complex rule. Expects a complex that
        /// IsProfilePIBased has accepted.
        /// </summary>
        private ProfileEntity[] DoProfileComplexSubProfileElementsAlternate(ProfileCreationContext context, ProfileEntity linearEntity2d, bool relaxFlag)
            {
            ProfileComplex complex = linearEntity2d.Geometry as ProfileComplex;

            // Same left-to-right orientation as the decomposition path, so the collected points
            // run in increasing X.
            if (complex.StartPoint.Coordinates.X > complex.EndPoint.Coordinates.X)
                complex.Reverse();

            ProfileElement[] lelements = complex.GetSubProfileElements();

            List<PIElement> elementsToProcess = new List<PIElement>();
            // Points are collected in order: the profile start, each vertex shared by two
            // consecutive lines, each curve's VPI, and the profile end.
            for (int i = 0; i < lelements.Length; i++)
                {
                // A curve at the start has its start point moved back two distance tolerances,
                // along the start tangent turned by π. A line uses its own start point.
                if (i == 0)
                    {
                    ProfileElement element = lelements[i];
                    G3DPoint_P3d point = element.StartPoint.Coordinates;
                    if ((element is ProfileParabola) || (element is ProfileCircularArc))
                        {
                        point = Bentley.RalmeNo.LinearGeometry.Helper.GetPointAtDistanceAndDirection(element.StartPoint.Coordinates, System.Math.PI + element.StartPoint.TangentDirection, 2.0 * Bentley.RalmeNo.LinearGeometry.ComparisonHelpers.DISTANCE_TOLERANCE);
                        }
                    PIElement pi = new PIElement(element, point);
                    elementsToProcess.Add(pi);
                    }
                ProfileLine prevLine = null;
                ProfileCircularArc prevC = null;
                ProfileParabola prevP = null;
                if ((prevLine = lelements[i] as ProfileLine) != null)
                    {
                    // Two lines in a row produce a PI at the shared vertex. The curve element
                    // stored for it is null, so the loop below adds that point without curve
                    // parameters.
                    if ((i != lelements.Length - 1) &&
                        (lelements[i + 1] is ProfileLine))
                        {
                        PIElement pi = new PIElement(prevP, prevLine.EndPoint.Coordinates);
                        elementsToProcess.Add(pi);
                        }
                    }
                else if ((prevP = lelements[i] as ProfileParabola) != null)
                    {
                    // Curves contribute their VPI; the curve itself is kept so its parameters can
                    // be read later.
                    PIElement pi = new PIElement(prevP, prevP.VPIPoint);
                    elementsToProcess.Add(pi);
                    }
                else if ((prevC = lelements[i] as ProfileCircularArc) != null)
                    {
                    PIElement pi = new PIElement(prevC, prevC.VPIPoint);
                    elementsToProcess.Add(pi);
                    }
                // A curve at the end has its end point pushed forward two distance tolerances
                // along its end tangent. A line uses its own end point.
                if (i == lelements.Length - 1)
                    {
                    ProfileElement element = lelements[i];
                    G3DPoint_P3d point = element.EndPoint.Coordinates;
                    if ((element is ProfileParabola) || (element is ProfileCircularArc))
                        {
                        point = Bentley.RalmeNo.LinearGeometry.Helper.GetPointAtDistanceAndDirection(element.EndPoint.Coordinates, element.EndPoint.TangentDirection, 2.0 * Bentley.RalmeNo.LinearGeometry.ComparisonHelpers.DISTANCE_TOLERANCE);
                        }
                    PIElement pi = new PIElement(element, point);
                    elementsToProcess.Add(pi);
                    }
                }
            ComplexByVPIRuleController ctrl = new ComplexByVPIRuleController();
            PointEntry[] pointEntries = new PointEntry[2];
            // Seeding needs two points. IsProfilePIBased admits only complexes with two or more
            // components, so at least the start and end points are present.
            PIElement first = elementsToProcess[0];
            PIElement second = elementsToProcess[1];

            pointEntries.SetValue(PointEntry.CreateInTwoDSpace(context.SectionSpace, first.PIPoint), 0);
            pointEntries.SetValue(PointEntry.CreateInTwoDSpace(context.SectionSpace, second.PIPoint), 1);

            ComplexVPIHelper helper = new ComplexVPIHelper(context.ObjectSpace, context.CivilModel, CreatePointHolderEntries(pointEntries, context.SectionSpace, ctrl), null, null, null, null, null, new OptionEntry<ProfileCurveBetweenElementsRule.VerticalCurveTypeSelection>(ProfileCurveBetweenElementsRule.VerticalCurveTypeSelection.Parabola), context.SectionSpace.GetPointEntity2dFactory(), context.SectionSpace.GetProfileEntityFactory(), context.SectionSpace.GetProfileEntityFactory(), context.GetConstrainedPointEntity2dFactory(), null);

            // Each later point is added with curve parameters from the previous point's element. A
            // parabola gives its projected length, an arc a curvature-based parameter, and a line
            // or null element nothing. Example: line, parabola, line yields start, VPI, end;
            // adding end uses the parabola's length and the Parabola type.
            for (int j = 2; j < elementsToProcess.Count; j++)
                {
                PIElement prev = elementsToProcess[j - 1];
                PIElement curr = elementsToProcess[j];
                PointEntryHolder point = PointEntryHolder.CreateFromShallowCopy(PointEntry.CreateInTwoDSpace(context.SectionSpace, curr.PIPoint), ctrl);
                OptionEntry<ProfileCurveBetweenElementsRule.VerticalCurveTypeSelection> type = null;
                DistanceEntry distance = null;
                VerticalCurveParameterEntry cc = null;

                ProfileLine line = null;
                ProfileParabola parabora = null;
                ProfileCircularArc circularArc = null;

                if ((line = prev.FilletElement as ProfileLine) != null)
                    { type = null; }
                else if ((parabora = prev.FilletElement as ProfileParabola) != null)
                    {
                    distance = DistanceEntry.CreateForUI(parabora.ProjectedLength);
                    type = new OptionEntry<ProfileCurveBetweenElementsRule.VerticalCurveTypeSelection>(ProfileCurveBetweenElementsRule.VerticalCurveTypeSelection.Parabola);
                    }
                else if ((circularArc = prev.FilletElement as ProfileCircularArc) != null)
                    {
                    // The arc parameter is the reciprocal of the curvature at mid-length, so its
                    // sign follows the curvature.
                    cc = VerticalCurveParameterEntry.CreateForUI(1.0 / circularArc.GetPointAtDistanceOffset(circularArc.Length * 0.5).Curvature);
                    type = new OptionEntry<ProfileCurveBetweenElementsRule.VerticalCurveTypeSelection>(ProfileCurveBetweenElementsRule.VerticalCurveTypeSelection.Circular);
                    }
                helper.AddPI(context.ObjectSpace, context.CivilModel, point, null, cc, distance, null, null, type, context.SectionSpace.GetPointEntity2dFactory(), context.SectionSpace.GetProfileEntityFactory(), context.GetConstrainedPointEntity2dFactory(), null);
                helper.UpdatelastVPITransition(context.ObjectSpace, cc, distance, null, null, type, context.SectionSpace.GetProfileEntityFactory(), context.GetConstrainedPointEntity2dFactory(), null);
                }
            // Rules are persisted before the complex rule is constructed. The complex is persisted
            // afterwards, and its entity list is copied out in order.
            helper.PersistRules(context.ObjectSpace);

            ComplexProfileToProfilesRule civilRule = helper.ConstructComplexProfileToProfilesRule(null, context.SectionSpace.GetProfileEntityFactory());
            helper.PersistComplex();
            int k = 0;
            ProfileEntity[] lcstr = new ProfileEntity[civilRule.ProfileEntityCount];
            foreach (ProfileEntity i in civilRule.ProfileEntityList)
                {
                lcstr[k++] = i;
                }
            return lcstr;
            }

        /// <summary>
        /// Profile counterpart of DoLinearComplexFromSubLinearElementList. Every member is Forward,
        /// and intervals replace their entity when switchToIntervals is set. An empty element list
        /// gives null instead of a rule.
        /// </summary>
        private ComplexProfileToProfilesRule DoProfileComplexFromSubProfileElementList(ProfileCreationContext context, ProfileEntity linearEntity2d, ProfileEntity[] sourceEntityList, bool switchToIntervals)
            {
            List<ComplexRuleEntry.DirectionEnum> compDirections = new List<ComplexRuleEntry.DirectionEnum>();
            List<ProfileEntity> elements = new List<ProfileEntity>();
            foreach (var i in sourceEntityList)
                {
                if (i.IntervalsCount > 0 & switchToIntervals)
                    {
                    foreach (var j in i.Intervals)
                        {
                        elements.Add(j as ProfileEntity);
                        compDirections.Add(ComplexRuleEntry.DirectionEnum.Forward);
                        }
                    }
                else
                    {
                    elements.Add(i);
                    compDirections.Add(ComplexRuleEntry.DirectionEnum.Forward);
                    }
                }

            ComplexProfileToProfilesRule civilRule = elements.Count == 0 ? null : new ComplexProfileToProfilesRule(context.CivilModel, elements, compDirections, linearEntity2d);
            if (civilRule != null)
                {
                civilRule.RuleState = context.RuleState;
                context.ObjectSpace.PersistChanges(civilRule);
                // The state goes to each member's own rule, or to its base entity's rule for an
                // interval. The complex is persisted once more afterwards.
                foreach (ProfileEntity entity in civilRule.ProfileEntityList)
                    {
                    if (entity.GeometricRule != null)
                        {
                        entity.GeometricRule.RuleState = civilRule.RuleState;
                        context.ObjectSpace.PersistChanges(entity.GeometricRule);
                        }
                    else if (entity.BaseLinearEntity2d != null && entity.BaseLinearEntity2d.GeometricRule != null)
                        {
                        entity.BaseLinearEntity2d.GeometricRule.RuleState = civilRule.RuleState;
                        context.ObjectSpace.PersistChanges(entity.BaseLinearEntity2d.GeometricRule);
                        }
                    }
                context.ObjectSpace.PersistChanges(civilRule);
                }
            return civilRule;
            }

        /// <summary>
        /// Builds one line rule per segment of the line string and binds the segment entities to
        /// linearEntity2d through a complex rule. Example: four vertices give three line rules; the
        /// second and third are snapped at their starts to the preceding segment's entity.
        /// </summary>
        private BaseLinElemHorizontalRule PersistLineStringRule(PlanCreationContext context, LineString lineStringEl, SnapPointInfo endPointSnap, TransitionDefinition backTransition, LinearEntity2dInPlan linearEntity2d)
            {
            G3DPoint_P3d[] vertices = lineStringEl.GetVertices();
            List<LinearEntity2dInPlan> pieces = new List<LinearEntity2dInPlan>();
            List<ComplexRuleEntry.DirectionEnum> directions = new List<ComplexRuleEntry.DirectionEnum>();
            for (int iHoriz = 1; iHoriz < lineStringEl.VerticesCount; iHoriz++)
                {
                G3DPoint_P3d startPt = vertices[iHoriz - 1];
                G3DPoint_P3d endPt = vertices[iHoriz];

                BaseLinElemHorizontalRule civilRule = PersistLineRule(context, startPt, endPt, endPointSnap, null, null, null);
                pieces.Add(civilRule.TargetLinearEntity as LinearEntity2dInPlan);
                directions.Add(ComplexRuleEntry.DirectionEnum.Forward);

                // The next segment's start point is tied to this segment's entity at the shared
                // vertex.
                endPointSnap = new SnapPointInfo(endPt, civilRule.TargetLinearEntity, context.PlanSpace);
                }
            // With switchToIntervals true, a segment entity that has intervals is replaced by them
            // in the complex.
            return this.DoLinearComplexFromSubLinearElementList(context, linearEntity2d, pieces.ToArray(), directions.ToArray(), true);
            }

        /// <summary>
        /// Profile counterpart of PersistLineStringRule. The complex profile rule is created and
        /// persisted here, bound to linearEntity2d cast to ProfileEntity; any other entity type
        /// gives null for that binding.
        /// </summary>
        private BaseProfileEntityRule PersistProfileLineStringRule(ProfileCreationContext context, ProfileLineString lineStringEl, SnapPointInfo endPointSnap, LinearEntity2d linearEntity2d)
            {
            G3DPoint_P3d[] vertices = lineStringEl.GetVertices();
            List<ProfileEntity> pieces = new List<ProfileEntity>();
            List<ComplexRuleEntry.DirectionEnum> directions = new List<ComplexRuleEntry.DirectionEnum>();
            for (int iHoriz = 1; iHoriz < lineStringEl.VerticesCount; iHoriz++)
                {
                G3DPoint_P3d startPt = vertices[iHoriz - 1];
                G3DPoint_P3d endPt = vertices[iHoriz];
                BaseProfileEntityRule civilRule = PersistProfileLineRule(context, startPt, endPt, endPointSnap, null, null);
                pieces.Add(civilRule.TargetLinearEntity as ProfileEntity);
                directions.Add(ComplexRuleEntry.DirectionEnum.Forward);

                endPointSnap = new SnapPointInfo(endPt, civilRule.TargetLinearEntity, context.SectionSpace);
                }

            ComplexProfileToProfilesRule civilRuleComplex = new ComplexProfileToProfilesRule(context.CivilModel, pieces, directions, linearEntity2d as ProfileEntity);
            context.ObjectSpace.PersistChanges(civilRuleComplex);
            return civilRuleComplex;
            }

        /// <summary>
        /// Makes a profile line rule. With a back element, the line is defined from that element.
        /// Without one, it is a segment between two points, with its start optionally snapped to
        /// the previous entity.
        /// </summary>
        private BaseProfileEntityRule PersistProfileLineRule(ProfileCreationContext context, G3DPoint_P3d startPt, G3DPoint_P3d endPt, SnapPointInfo endPointSnap, ProfileEntity backElement, LinearEntity2d linearEntity2d)
            {
            PointEntry startPntEntry = CreateInTwoDSpace(context.SectionSpace, startPt);
            PointEntry endPntEntry = CreateInTwoDSpace(context.SectionSpace, endPt);
            if (backElement != null)
                {
                OptionEntry<ElementExtendOrTrimElementOption> trimOrExtend = new OptionEntry<ElementExtendOrTrimElementOption>(ElementExtendOrTrimElementOption.None);
                DeltaZEntry distanceFromElement = DeltaZEntry.CreateForUI(0);
                // The rule starts on the back element, at the snap coordinates when a snap is
                // given and at the back element's end point otherwise. The delta Z is zero and no
                // trimming is requested.
                PointEntry startPointOnBackelement = CreateInTwoDSpace(context.SectionSpace, endPointSnap != null ? endPointSnap.Coordinates : backElement.Geometry.EndPoint.Coordinates);
                ProfileLineFromElementRule civilRuleFromElmement = new ProfileLineFromElementRule(context.CivilModel, backElement, distanceFromElement, startPntEntry, endPntEntry, startPointOnBackelement, trimOrExtend, context.ProfileEntityFactory, context.GetConstrainedPointEntity2dFactory());
                context.ObjectSpace.PersistChanges(civilRuleFromElmement);
                return civilRuleFromElmement;
                }
            else
                {
                if (endPointSnap != null)
                    SnapPointAssociator.SetPointSnap(startPt, endPointSnap, context.ObjectSpace, startPntEntry.PointElement);
                SegmentDefinition segDef = new SegmentDefinition(startPntEntry, endPntEntry);

                ProfileLineByOriginThroughPointRule template = new ProfileLineByOriginThroughPointRule(context.CivilModel, startPntEntry, endPntEntry);
                ProfileLineSegmentRule civilLineSeg;
                // The true flag binds the segment rule to an existing entity. Without one, the
                // context factory creates the entity.
                if (linearEntity2d != null)
                    civilLineSeg = new ProfileLineSegmentRule(context.CivilModel, template, segDef, linearEntity2d as ProfileEntity, true);
                else
                    civilLineSeg = new ProfileLineSegmentRule(context.CivilModel, template, segDef, context.ProfileEntityFactory);
                context.ObjectSpace.PersistChanges(civilLineSeg);
                return civilLineSeg;
                }
            }

        /// <summary>
        /// Plan counterpart of PersistProfileLineRule: either a line from a back element, or a
        /// point-to-point segment rule with an optional start snap.
        /// </summary>
        private BaseLinElemHorizontalRule PersistLineRule(PlanCreationContext context, G3DPoint_P3d startPt, G3DPoint_P3d endPt, SnapPointInfo endPointSnap, LinearEntity2d backElement, TransitionDefinition backTransition, LinearEntity2d linearEntity2d)
            {
            PointEntry startPntEntry = CreateInTwoDSpace(context.PlanSpace, startPt);
            PointEntry endPntEntry = CreateInTwoDSpace(context.PlanSpace, endPt);
            if (backElement != null)
                {
                // The new line's plan length becomes the rule's distance. For a line from (0,0) to
                // (3,4) it is 5.
                double xDistance = BCMath.Distance2d(startPt.X, startPt.Y, endPt.X, endPt.Y);
                OptionEntry<ElementExtendOrTrimElementOption> trimOrExtend = new OptionEntry<ElementExtendOrTrimElementOption>(ElementExtendOrTrimElementOption.None);
                OffsetEntry distanceFromElement = OffsetEntry.CreateForUI(0);
                AngleEntry angleFromElement = AngleEntry.CreateForUI(0);
                // The angle and both offsets are zero and the solution is fixed to Right, so only
                // the distance reflects the source line.
                OptionEntry<LineFromElementRule.SolutionSelection> solution = new OptionEntry<LineFromElementRule.SolutionSelection>(LineFromElementRule.SolutionSelection.Right);
                OffsetEntry distanceAlongElement = OffsetEntry.CreateForUI(0);
                OffsetEntry xDistanceFromElement = OffsetEntry.CreateForUI(xDistance);
                // The start is replaced by the back element's end point, so the line begins where
                // the back element ends, regardless of the source line's own start.
                startPntEntry = CreateInTwoDSpace(context.PlanSpace, backElement.Geometry.EndPoint.Coordinates);
                LineFromElementRule civilRuleFromElement = new LineFromElementRule(context.CivilModel, startPntEntry, angleFromElement, distanceAlongElement, xDistanceFromElement, backElement, distanceFromElement, backTransition, trimOrExtend, solution, context.LinearEntity2dFactory, context.GetConstrainedPointEntity2dFactory());
                context.ObjectSpace.PersistChanges(civilRuleFromElement);
                return civilRuleFromElement;
                }
            else
                {
                if (endPointSnap != null)
                    SnapPointAssociator.SetPointSnap(startPt, endPointSnap, context.ObjectSpace, startPntEntry.PointElement);
                SegmentDefinition segDef = new SegmentDefinition(startPntEntry, endPntEntry);

                LineByOriginThroughPointRule template = new LineByOriginThroughPointRule(context.CivilModel, startPntEntry, endPntEntry);
                LineSegmentRule civilLineSeg;
                if (linearEntity2d != null)
                    civilLineSeg = new LineSegmentRule(context.CivilModel, template, segDef, linearEntity2d, true);
                else
                    civilLineSeg = new LineSegmentRule(context.CivilModel, template, segDef, context.LinearEntity2dFactory);
                context.ObjectSpace.PersistChanges(civilLineSeg);
                return civilLineSeg;
                }
            }

        /// <summary>
        /// Makes a profile curve rule for a parabola or circular arc. With a back element, it first
        /// tries a curve built from that element and keeps it only if the result matches the
        /// source. Otherwise, or without a back element, it builds a two-through-points curve rule.
        /// </summary>
        private BaseProfileEntityRule PersistProfileCurveRule(ProfileCreationContext context, ProfileElement originalCurve, SnapPointInfo endPointSnap, ProfileEntity backElement, LinearEntity2d linearEntity2d)
            {
            Bentley.RalmeNo.LinearGeometry.ProfileParabola parabola = originalCurve as Bentley.RalmeNo.LinearGeometry.ProfileParabola;
            Bentley.RalmeNo.LinearGeometry.ProfileCircularArc circularCurve = originalCurve as Bentley.RalmeNo.LinearGeometry.ProfileCircularArc;

            PointEntry sectionStartPntEntry = CreateInTwoDSpace(context.SectionSpace, originalCurve.StartPoint.Coordinates);
            PointEntry sectionEndPntEntry = CreateInTwoDSpace(context.SectionSpace, originalCurve.EndPoint.Coordinates);
            OptionEntry<ProfileCurveGeometry> curveType = new OptionEntry<ProfileCurveGeometry>(parabola != null ? ProfileCurveGeometry.Parabola : ProfileCurveGeometry.CircularArc);

            IPointEntity2dFactory pointEntity2dFactory = context.SectionSpace.GetPointEntity2dFactory();
            BaseProfileEntityRule civilRule = null;

            // The curvature sign used below comes from the parabola's summit point or from the
            // arc's mid-length point.
            LinearPoint summitPoint = parabola != null ? parabola.SummitPoint : circularCurve.GetPointAtDistanceOffset(circularCurve.Length * 0.5);
            if (backElement != null)
                {
                OptionEntry<ElementExtendOrTrimElementOption> trimOrExtend = new OptionEntry<ElementExtendOrTrimElementOption>(ElementExtendOrTrimElementOption.None);
                DeltaZEntry distanceFromElement = DeltaZEntry.CreateForUI(0);
                PointEntry startPointOnBackelement = null;
                if (endPointSnap != null)
                    startPointOnBackelement = CreateInTwoDSpace(context.SectionSpace, endPointSnap.Coordinates);
                else
                    startPointOnBackelement = CreateInTwoDSpace(context.SectionSpace, backElement.Geometry.EndPoint.Coordinates);
                // Negative curvature selects Crest, anything else Sag.
                OptionEntry<ProfileCurveFromElementRule.SolutionSelection> solution = new OptionEntry<ProfileCurveFromElementRule.SolutionSelection>(summitPoint.Curvature < 0.0 ? ProfileCurveFromElementRule.SolutionSelection.Crest : ProfileCurveFromElementRule.SolutionSelection.Sag);
                civilRule = new ProfileCurveFromElementRule(context.CivilModel, backElement, sectionStartPntEntry, sectionEndPntEntry, distanceFromElement, solution, startPointOnBackelement, curveType, trimOrExtend, context.ProfileEntityFactory, context.GetConstrainedPointEntity2dFactory());
                // A rule whose computed geometry differs from the source in type, end points or
                // length is dropped, which sends control to the standalone branch. A rule with no
                // computed geometry is kept.
                if (civilRule.TargetLinearEntity.BaseGeometry != null && !DoElementsMatch(originalCurve, civilRule.TargetLinearEntity.BaseGeometry))
                    civilRule = null;
                }
            if (civilRule == null)
                {
                ProfileCurveArcDefinition curveArcDef = new ProfileCurveArcDefinition(sectionStartPntEntry, sectionEndPntEntry);
                // The parameter is 1/(2·coefficient) for a parabola, so a coefficient of 0.0005
                // gives 1000. For an arc it is the radius.
                VerticalCurveParameterEntry kValue = VerticalCurveParameterEntry.CreateForUI(parabola != null ? (1.0 / (2.0 * parabola.Coefficient)) : circularCurve.Radius);
                // For this rule, negative curvature selects Sag and anything else Crest.
                OptionEntry<ProfileCurve2ThroughPointsRule.SolutionSelection> solution = new OptionEntry<ProfileCurve2ThroughPointsRule.SolutionSelection>(summitPoint.Curvature < 0.0 ? ProfileCurve2ThroughPointsRule.SolutionSelection.Sag : ProfileCurve2ThroughPointsRule.SolutionSelection.Crest);

                // the PI is what the ProfileCurveByPCPTRule keys off it, we want to keep it the same
                ProfileCurve2ThroughPointsVCParameterRule sevenProfileCurveRule = new ProfileCurve2ThroughPointsVCParameterRule(context.CivilModel, sectionStartPntEntry, sectionEndPntEntry, kValue, solution, curveType, pointEntity2dFactory);

                // When a snap is given, the curve's start point is tied to the previous entity.
                if (endPointSnap != null)
                    SnapPointAssociator.SetPointSnap(originalCurve.StartPoint.Coordinates, endPointSnap, context.ObjectSpace, sectionStartPntEntry.PointElement);
                if (linearEntity2d != null)
                    civilRule = new ProfileCurveRule(context.CivilModel, sevenProfileCurveRule, curveArcDef, linearEntity2d as ProfileEntity, true);
                else
                    civilRule = new ProfileCurveRule(context.CivilModel, sevenProfileCurveRule, curveArcDef, context.ProfileEntityFactory);
                }
            // Persists whichever rule is returned. A dropped from-element rule is not persisted
            // here.
            if (civilRule != null)
                {
                context.ObjectSpace.PersistChanges(civilRule);
                }
            return civilRule;
            }

        /// <summary>
        /// Makes a plan arc rule. With a back element, the arc continues from it through an
        /// ArcFromElementRule. Without one, it becomes a placed full circle or an arc through two
        /// points with a sweep.
        /// </summary>
        private BaseLinElemHorizontalRule PersistCircularArcRule(PlanCreationContext context, CircularArc circle, SnapPointInfo endPointSnap, LinearEntity2d backElement, TransitionDefinition backTransition, LinearEntity2d linearEntity2d)
            {
            PointEntry sectionStartPntEntry = CreateInTwoDSpace(context.PlanSpace, circle.StartPoint.Coordinates);
            PointEntry sectionEndPntEntry = CreateInTwoDSpace(context.PlanSpace, circle.EndPoint.Coordinates);
            PointEntry sectionCenterPntEntry = CreateInTwoDSpace(context.PlanSpace, circle.CenterPoint);
            RadiusEntry radius = RadiusEntry.CreateForUI(circle.Radius);
            // A negative sweep means clockwise, and the sweep entry holds its magnitude. A sweep
            // of −0.5 rad gives Clockwise and 0.5.
            Bentley.RalmeNo.LinearGeometry.Hand clockWise = Bentley.RalmeNo.LinearGeometry.Hand.CounterClockwise;
            if (circle.SweepAngle < 0.0)
                clockWise = Bentley.RalmeNo.LinearGeometry.Hand.Clockwise;
            OptionEntry<Bentley.RalmeNo.LinearGeometry.Hand> clockWiseEntry = new OptionEntry<Bentley.RalmeNo.LinearGeometry.Hand>(clockWise);
            AngleEntry sweep = AngleEntry.CreateForUI(System.Math.Abs(circle.SweepAngle));
            IPointEntity2dFactory pointFactory = context.PlanSpace.GetPointEntity2dFactory();
            if (backElement != null)
                {
                OptionEntry<ElementExtendOrTrimElementOption> trimOrExtend = new OptionEntry<ElementExtendOrTrimElementOption>(ElementExtendOrTrimElementOption.None);
                OffsetEntry distanceFromElement = OffsetEntry.CreateForUI(0);
                TaperDefinition taperDefinition = new TaperDefinition();
                // The arc starts at the back element's end point instead of its own start.
                sectionStartPntEntry = CreateInTwoDSpace(context.PlanSpace, backElement.Geometry.EndPoint.Coordinates);

                LinearEntity2d linearEntity = m_useFactory ? null : context.LinearEntity2dFactory.CreateLinearEntity2d(circle);
                TransitionDefinition back = new TransitionDefinition();
                TransitionDefinition ahead = new TransitionDefinition();
                // A double-spiral back transition is split into its back and ahead halves.
                // Otherwise it serves as the back transition, and the ahead one stays default.
                if (backTransition.IsDoubleSpiral == false)
                    back = backTransition;
                else
                    {
                    back = backTransition.BackTransition;
                    ahead = backTransition.AheadTransition;
                    }
                bool opposite;
                // Only the direction result is used. When the back element's end tangent points
                // against the arc's start tangent, isBackOppositeToForward becomes false.
                elementsTangential(backElement.BaseGeometry, circle, out opposite);
                BoolEntry isBackOppositeToForward = new BoolEntry(!opposite);

                ArcFromElementRule civilArcRuleFromElement = null;
                if (m_useFactory)
                    {
                    // When the sweep compares equal to zero as a direction, the rule takes the
                    // sweep value; otherwise it takes the end point. The four constructions differ
                    // only in this choice and in whether the factory or the prepared entity
                    // supplies the target.
                    if (ComparisonHelpers.DirectionNearEqual(0, circle.SweepAngle))
                        civilArcRuleFromElement = new ArcFromElementRule(context.CivilModel, sectionStartPntEntry, radius, sweep, backElement, distanceFromElement,
                                                                         taperDefinition, back, null, ahead,
                                                                         new BoolEntry(true),
                                                                         clockWiseEntry,
                                                                         new BoolEntry(false),
                                                                         new BoolEntry(false),
                                                                         isBackOppositeToForward, trimOrExtend, context.LinearEntity2dFactory, context.GetConstrainedPointEntity2dFactory());
                    else
                        civilArcRuleFromElement = new ArcFromElementRule(context.CivilModel, sectionStartPntEntry, radius, sectionEndPntEntry, backElement, distanceFromElement,
                                                                         taperDefinition, back, null, ahead,
                                                                         new BoolEntry(true),
                                                                         clockWiseEntry,
                                                                         new BoolEntry(false),
                                                                         new BoolEntry(false),
                                                                         isBackOppositeToForward, trimOrExtend, context.LinearEntity2dFactory, context.GetConstrainedPointEntity2dFactory());
                    }
                else
                    {
                    if (ComparisonHelpers.DirectionNearEqual(0, circle.SweepAngle))
                        civilArcRuleFromElement = new ArcFromElementRule(context.CivilModel, sectionStartPntEntry, radius, sweep, backElement, distanceFromElement,
                                                                         taperDefinition, back, null, ahead,
                                                                         new BoolEntry(true),
                                                                         clockWiseEntry,
                                                                         new BoolEntry(false),
                                                                         new BoolEntry(false),
                                                                         isBackOppositeToForward, trimOrExtend, linearEntity, context.GetConstrainedPointEntity2dFactory());
                    else
                        civilArcRuleFromElement = new ArcFromElementRule(context.CivilModel, sectionStartPntEntry, radius, sectionEndPntEntry, backElement, distanceFromElement,
                                                                         taperDefinition, back, null, ahead,
                                                                         new BoolEntry(true),
                                                                         clockWiseEntry,
                                                                         new BoolEntry(false),
                                                                         new BoolEntry(false),
                                                                         isBackOppositeToForward, trimOrExtend, linearEntity, context.GetConstrainedPointEntity2dFactory());
                    }
                context.ObjectSpace.PersistChanges(civilArcRuleFromElement);
                return civilArcRuleFromElement;
                }
            else
                {
                if (endPointSnap != null)
                    SnapPointAssociator.SetPointSnap(circle.StartPoint.Coordinates, endPointSnap, context.ObjectSpace, sectionStartPntEntry.PointElement);
                ArcDefinition arcDef = new ArcDefinition(sectionStartPntEntry, sectionEndPntEntry);
                CircleRule circleRule = null;
                if (linearEntity2d == null)
                    linearEntity2d = context.LinearEntity2dFactory.CreateLinearEntity2d(circle);
                // A sweep within s_angularTolerance of 2π in magnitude is treated as a full
                // circle, placed from centre and radius. The start and end entries are not used in
                // that case.
                if (ComparisonHelpers.DirectionNearEqual(2.0 * System.Math.PI, System.Math.Abs(circle.SweepAngle), s_angularTolerance))
                    {
                    circleRule = new CircleByCenterRadiusRule(context.CivilModel, sectionCenterPntEntry, radius, pointFactory);
                    PlaceCircleRule pl;
                    if (linearEntity2d != null)
                        pl = new PlaceCircleRule(context.CivilModel, circleRule, linearEntity2d);
                    else
                        pl = new PlaceCircleRule(context.CivilModel, circleRule, context.LinearEntity2dFactory);
                    context.ObjectSpace.PersistChanges(pl);
                    return pl;
                    }
                else
                    {
                    // The centre's side of the chord from start to end is passed, together with
                    // the sweep, to the two-point circle rule.
                    OptionEntry<CircleRule.CircleSide> centerSide = new OptionEntry<CircleRule.CircleSide>(DetermineCenterSide(circle.StartPoint.Coordinates, circle.EndPoint.Coordinates, circle.CenterPoint));
                    circleRule = new CircleBy2ThroughPointsSweepRule(context.CivilModel, sectionStartPntEntry, sectionEndPntEntry, sweep, centerSide, pointFactory);
                    if (linearEntity2d == null)
                        linearEntity2d = context.LinearEntity2dFactory.CreateLinearEntity2d(circle);
                    CircularArcRule civilArcRule;
                    if (linearEntity2d != null)
                        civilArcRule = new CircularArcRule(context.CivilModel, circleRule, clockWiseEntry, arcDef, linearEntity2d);
                    else
                        civilArcRule = new CircularArcRule(context.CivilModel, circleRule, clockWiseEntry, arcDef, context.LinearEntity2dFactory);
                    context.ObjectSpace.PersistChanges(civilArcRule);
                    return civilArcRule;
                    }
                }
            }

        /// <summary>
        /// Builds a spiral rule from the entity next to the spiral. Going forward, the spiral
        /// starts at the back entity's end; otherwise it is built backwards from that entity's
        /// start. Returns null when the spiral's radius at the joint differs from the entity's
        /// radius there.
        /// </summary>
        private SpiralFromElementRule GetSpiralRuleFromElement(PlanCreationContext context, LinearEntity2d backEntity, G3DPoint_P3d endPt, Bentley.RalmeNo.LinearGeometry.Spiral spiral, bool isForward)
            {
            var backElement = backEntity.BaseGeometry;
            double spiralDistance = System.Math.Abs(isForward ? spiral.StartRadius : spiral.EndRadius);
            double backDistance = System.Math.Abs(isForward ? backElement.EndPoint.Curvature : backElement.StartPoint.Curvature);
            // Straight back geometry gives 0. An end curvature of 0.002 gives 500, which matches a
            // spiral joint radius of −500 once magnitudes are taken.
            backDistance = backDistance == 0 ? 0 : 1 / backDistance;

            // this validation stops the creation if the radii dont match, in freeform the spiral and circular arcs joy and radii match
            // this does not fail in Rule from Geometry path as it has valid linearEntities passed in.
            // this was put here as a result of this being the original geometry, however ComplexConstructions validate this condition much better
            // and this validation screws us up when we are doing things like ROF cut and fill where there is no geometry to duplicate
            if (!ComparisonHelpers.DistancesNearEqual(backDistance, spiralDistance))
                return null;

            // The rule's radius is the spiral's far end: its end radius going forward, its start
            // radius when built backwards.
            RadiusEntry radius = RadiusEntry.CreateForUI(isForward ? spiral.EndRadius : spiral.StartRadius);
            PointEntry sectionStartPntEntry = CreateInTwoDSpace(context.PlanSpace, isForward ? backElement.EndPoint.Coordinates : backElement.StartPoint.Coordinates);
            OffsetEntry distanceFromElement = OffsetEntry.CreateForUI(0);
            PointEntry sectionEndPntEntry = CreateInTwoDSpace(context.PlanSpace, endPt);
            // Building backwards flips the spiral's hand.
            OptionEntry<Bentley.RalmeNo.LinearGeometry.Hand> clockWiseEntry = new OptionEntry<Bentley.RalmeNo.LinearGeometry.Hand>(isForward ? spiral.Hand : (spiral.Hand == Bentley.RalmeNo.LinearGeometry.Hand.Clockwise ? Bentley.RalmeNo.LinearGeometry.Hand.CounterClockwise : Bentley.RalmeNo.LinearGeometry.Hand.Clockwise));
            OptionEntry<ElementExtendOrTrimElementOption> trimOrExtend = new OptionEntry<ElementExtendOrTrimElementOption>(ElementExtendOrTrimElementOption.None);
            BoolEntry isBackOppositeToForward = new BoolEntry(isForward);
            // The transition is described from this spiral alone. The rule's entity comes from the
            // plan space's factory, not the context's.
            return new SpiralFromElementRule(context.CivilModel, sectionStartPntEntry, radius, sectionEndPntEntry, backEntity, distanceFromElement, GetTransitionDefinitionFromElement(new Bentley.RalmeNo.LinearGeometry.LinearElement[] { spiral }, false), clockWiseEntry, isBackOppositeToForward, trimOrExtend, context.PlanSpace.GetLinearEntity2dFactory(), context.GetConstrainedPointEntity2dFactory());
            }

        /// <summary>
        /// Describes one or two transition elements for a rule. Null, empty or more than two
        /// elements give a default transition.
        /// </summary>
        private TransitionDefinition GetTransitionDefinitionFromElement(Bentley.RalmeNo.LinearGeometry.LinearElement[] elements, bool isAhead)
            {
            if (elements == null)
                return new TransitionDefinition();
            if (elements.Length == 0 || elements.Length > 2)
                return new TransitionDefinition();

            Bentley.RalmeNo.LinearGeometry.CircularArc arc = elements[0] as Bentley.RalmeNo.LinearGeometry.CircularArc;
            // An arc as first element gives a curve-length transition with its length and radius,
            // whatever follows it.
            if (arc != null)
                return new TransitionDefinition(TransitionDefinitionMethod.CurveLength, DistanceEntry.CreateForUI(elements[0].Length), RadiusEntry.CreateForUI(arc.Radius));

            Bentley.RalmeNo.LinearGeometry.Spiral spiralSingle = elements[0] as Bentley.RalmeNo.LinearGeometry.Spiral;

            var bothSpirals = elements.Length > 1 ? (elements[1] as Bentley.RalmeNo.LinearGeometry.Spiral) : null;

            if (spiralSingle != null)
                {
                // The spiral constant is used only when configured and when the spiral is not a
                // Bess single spiral. Otherwise a length is used, which for a Bess single spiral
                // is Xs.
                TransitionDefinitionMethod method = PreferSpiralParameter() && spiralSingle.SpiralType != Bentley.RalmeNo.LinearGeometry.SpiralType.BessSingleSpiral ? TransitionDefinitionMethod.SpiralParameter : TransitionDefinitionMethod.SpiralLength;
                if ((bothSpirals != null))
                    {
                    Entry one = null, two = null;
                    if (method == TransitionDefinitionMethod.SpiralParameter)
                        {
                        one = DoubleEntry.CreateForUI(spiralSingle.Constant);
                        two = DoubleEntry.CreateForUI(bothSpirals.Constant);
                        }
                    else
                        {
                        one = DistanceEntry.CreateForUI(spiralSingle.SpiralType == Bentley.RalmeNo.LinearGeometry.SpiralType.BessSingleSpiral ? spiralSingle.Xs : spiralSingle.Length);
                        two = DistanceEntry.CreateForUI(bothSpirals.SpiralType == Bentley.RalmeNo.LinearGeometry.SpiralType.BessSingleSpiral ? bothSpirals.Xs : bothSpirals.Length);
                        }

                    // Two spirals form one double transition with zero distance between them;
                    // isAhead is passed along to that definition.
                    TransitionDefinition backSpiral = new TransitionDefinition(method, one, spiralSingle.SpiralType);
                    TransitionDefinition aheadSpiral = new TransitionDefinition(method, two, bothSpirals.SpiralType);
                    return new TransitionDefinition(backSpiral, new DistanceEntry(0), aheadSpiral, isAhead);
                    }
                else
                    {
                    Entry one = null;

                    if (method == TransitionDefinitionMethod.SpiralParameter)
                        {
                        one = DoubleEntry.CreateForUI(spiralSingle.Constant);
                        }
                    else
                        {
                        one = DistanceEntry.CreateForUI(spiralSingle.SpiralType == Bentley.RalmeNo.LinearGeometry.SpiralType.BessSingleSpiral ? spiralSingle.Xs : spiralSingle.Length);
                        }
                    return new TransitionDefinition(method, one, spiralSingle.SpiralType);
                    }
                }
            // A first element that is neither arc nor spiral, such as a line, gives the default.
            return new TransitionDefinition();
            }

        /// <summary>
        /// Matches when both elements exist, share a runtime type, and agree within comparison
        /// tolerances on start point, end point and length.
        /// </summary>
        private bool DoElementsMatch(LinearElement originalElement, LinearElement calculatedElement)
            {
            if ((originalElement == null) || (calculatedElement == null))
                return false;
            if (originalElement.GetType() != calculatedElement.GetType())
                return false;
            if (!ComparisonHelpers.PointsNearEqual(calculatedElement.StartPoint.Coordinates, originalElement.StartPoint.Coordinates))
                return false;
            if (!ComparisonHelpers.PointsNearEqual(calculatedElement.EndPoint.Coordinates, originalElement.EndPoint.Coordinates))
                return false;
            if (!ComparisonHelpers.DistancesNearEqual(calculatedElement.Length, originalElement.Length))
                return false;
            return true;
            }

        /// <summary>
        /// Compares turning sides by curvature sign. An arc uses its start curvature; a spiral uses
        /// its start or, when that is zero, its end. Any other element counts as zero, and zero
        /// matches anything. Example: an arc at 0.01 and a spiral ending at −0.002 differ.
        /// </summary>
        private bool HandsAreTheSame(LinearElement el1, LinearElement el2)
            {
            Bentley.RalmeNo.LinearGeometry.CircularArc circ1 = el1 as Bentley.RalmeNo.LinearGeometry.CircularArc;
            Bentley.RalmeNo.LinearGeometry.CircularArc circ2 = el2 as Bentley.RalmeNo.LinearGeometry.CircularArc;
            Bentley.RalmeNo.LinearGeometry.Spiral spiral1 = el1 as Bentley.RalmeNo.LinearGeometry.Spiral;
            Bentley.RalmeNo.LinearGeometry.Spiral spiral2 = el2 as Bentley.RalmeNo.LinearGeometry.Spiral;

            double firstValue = circ1 != null ? circ1.StartPoint.Curvature : spiral1 != null ? (spiral1.StartPoint.Curvature == 0 ? spiral1.EndPoint.Curvature : spiral1.StartPoint.Curvature) : 0;
            double secondValue = circ2 != null ? circ2.StartPoint.Curvature : spiral2 != null ? (spiral2.StartPoint.Curvature == 0 ? spiral2.EndPoint.Curvature : spiral2.StartPoint.Curvature) : 0;// no arc, so it will be curvature zero
            if (firstValue == 0 || secondValue == 0)
                return true;
            else
                return System.Math.Sign(firstValue) == System.Math.Sign(secondValue);
            }

        /// <summary>
        /// Uses the tightest angular tolerance. Callers use the result to decide whether a joint
        /// needs a correction notice.
        /// </summary>
        private bool elementsFullyTangential(LinearElement el1, LinearElement el2)
            {
            return ComparisonHelpers.DirectionNearEqual(el1.EndPoint.TangentDirection, el2.StartPoint.TangentDirection, s_noSignificantAngularTolerance);
            }

        /// <summary>
        /// Compares the XY tangent angles at the joint with s_angularTolerance, or with a hundred
        /// times that when either element is a spiral.
        /// </summary>
        private bool elementsTangential(LinearElement el1, LinearElement el2)
            {
            DVector3d vec1 = el1.EndPoint.TangentVector;
            DVector3d vec2 = el2.StartPoint.TangentVector;

            if (el1 is Bentley.RalmeNo.LinearGeometry.Spiral || el2 is Bentley.RalmeNo.LinearGeometry.Spiral)
                return ComparisonHelpers.DirectionNearEqual(vec1.AngleXY.Radians, vec2.AngleXY.Radians, s_angularTolerance * 100);
            else
                return ComparisonHelpers.DirectionNearEqual(vec1.AngleXY.Radians, vec2.AngleXY.Radians, s_angularTolerance);
            }

        /// <summary>
        /// As the overload above, but a second tangent pointing against the first is negated before
        /// comparing, and the reversal is reported through isOpposite. Example: an end tangent
        /// (1,0) and a start tangent (−1,0) give isOpposite true and a tangential result.
        /// </summary>
        private bool elementsTangential(LinearElement el1, LinearElement el2, out bool isOpposite)
            {
            DVector3d tangentVec1 = el1.EndPoint.TangentVector;
            DVector3d tangentVec2 = el2.StartPoint.TangentVector;
            isOpposite = (tangentVec1.DotProductXY(tangentVec2)) < 0.0;
            if (isOpposite)
                tangentVec2.NegateInPlace();

            if (el1 is Bentley.RalmeNo.LinearGeometry.Spiral || el2 is Bentley.RalmeNo.LinearGeometry.Spiral)
                return ComparisonHelpers.DirectionNearEqual(tangentVec1.AngleXY.Radians, tangentVec2.AngleXY.Radians, s_angularTolerance * 100);
            else
                return ComparisonHelpers.DirectionNearEqual(tangentVec1.AngleXY.Radians, tangentVec2.AngleXY.Radians, s_angularTolerance);
            }

        private static bool elementsConnected(LinearElement el1, LinearElement el2)
            {
            return elementsConnected(el1, el2, Helpers.DefaultPointToPointTolerance);
            }

        /// <summary>
        /// Checks in XY only: el2's start is flattened to zero height and compared with el1's end
        /// by XY distance.
        /// </summary>
        private static bool elementsConnected(LinearElement el1, LinearElement el2, double p2pTolerance)
            {
            var flattenPoint = new DPoint3d(el2.StartPoint.Coordinates.X, el2.StartPoint.Coordinates.Y);
            return el1.EndPoint.Coordinates.IsWithinToleranceXY(flattenPoint, p2pTolerance);
            }

        /// <summary>
        /// Compares the end and start tangent directions with the given tolerance; the overload
        /// below uses the default one.
        /// </summary>
        private static bool horizontalElementsTangential(LinearElement el1, LinearElement el2, double angularTolerance)
            {
            return ComparisonHelpers.DirectionNearEqual(el1.EndPoint.TangentDirection, el2.StartPoint.TangentDirection, angularTolerance); 
            }

        private static bool horizontalElementsTangential(LinearElement el1, LinearElement el2)
            {
            return ComparisonHelpers.DirectionNearEqual(el1.EndPoint.TangentDirection, el2.StartPoint.TangentDirection);
            }

        /// <summary>
        /// Compares each element's slope at its own joint X. The overload with a tolerance argument
        /// allows a looser match.
        /// </summary>
        private static bool profileElementsTangential(ProfileElement el1, ProfileElement el2)
            {
            return ComparisonHelpers.SlopesNearEqual(el1.GetSlopeAtX(el1.EndPoint.Coordinates.X), el2.GetSlopeAtX(el2.StartPoint.Coordinates.X));
            }

        private static bool profileElementsTangential(ProfileElement el1, ProfileElement el2, double slopeTolerance)
            {
            return ComparisonHelpers.SlopesNearEqual(el1.GetSlopeAtX(el1.EndPoint.Coordinates.X), el2.GetSlopeAtX(el2.StartPoint.Coordinates.X), slopeTolerance);
            }

        /// <summary>
        /// Without spirals, a pair must be tangential and turn the same way. With a spiral,
        /// connection replaces tangency.
        /// </summary>
        private bool ValidForFillet(LinearElement el1, LinearElement el2)
            {
            Bentley.RalmeNo.LinearGeometry.Spiral spiral1 = el1 as Bentley.RalmeNo.LinearGeometry.Spiral;
            Bentley.RalmeNo.LinearGeometry.Spiral spiral2 = el2 as Bentley.RalmeNo.LinearGeometry.Spiral;
            if (spiral1 == null && spiral2 == null)
                return elementsTangential(el1, el2) && HandsAreTheSame(el1, el2);
            else
                return elementsConnected(el1, el2) && HandsAreTheSame(el1, el2);
            }

        /// <summary>
        /// A profile pair is valid when the slopes agree at the joint under the default slope
        /// tolerance.
        /// </summary>
        private bool ValidForElementBetween(ProfileElement el1, ProfileElement el2)
            {
            return profileElementsTangential(el1, el2);
            }

        /// <summary>
        /// Projects the centre onto the perpendicular of the chord from start to end. A positive
        /// offset gives Right; zero or negative gives Left.
        /// </summary>
        CircleRule.CircleSide DetermineCenterSide(G3DPoint_P3d startPt, G3DPoint_P3d endPt, G3DPoint_P3d centrePt)
            {
            var line = Line.Create1(startPt, endPt);
            var projected = line.ProjectPointOnPerpendicular(centrePt);

            if (projected.Offset > 0)
                return CircleRule.CircleSide.Right;

            return CircleRule.CircleSide.Left;
            }

        /// <summary>
        /// False when the ahead start direction lies within the sweep of π·clockWiseFillet radians
        /// from the back end direction, true otherwise. A true result switches PersistFilletRule to
        /// the Loop method.
        /// </summary>
        private bool DirectionDifferenceGreaterThanPI(LinearElement el1, LinearElement el2, int clockWiseFillet)
            {
            Bentley.GeometryNET.Angle backElDirection = Bentley.GeometryNET.Angle.FromRadians(el1.EndPoint.TangentDirection);
            if (Bentley.GeometryNET.Angle.FromRadians(el2.StartPoint.TangentDirection).InSweep(backElDirection, Angle.PI * clockWiseFillet))
                return false;
            return true;
            }

        /// <summary>
        /// The result is the negation of IsHorizontalTooComplexToRule.
        /// </summary>
        private bool IsHorizontalOkayToRule(LinearEntity2d linearEntity2d, string name, bool relaxFlag)
            {
            bool okay = true;

            if (IsHorizontalTooComplexToRule(linearEntity2d, relaxFlag))
                {
                okay = false;
                }
            return okay;
            }

        /// <summary>
        /// With merging on, a complex made only of lines and line strings is accepted only when it
        /// is a single ProfileLine or Line: one line passes, while two lines or one line string
        /// fail. Non-complex geometry, mixed complexes and merging off all pass.
        /// </summary>
        private bool IsVerticalOkayToRule(LinearEntity2d linearEntity2d, string name, bool relaxFlag)
            {
            if (m_mergeProfileLinesToProfileLineString)
                {
                bool areEntitiesLinesOrLineStrings = true;
                ProfileComplex complex = linearEntity2d.Geometry as ProfileComplex;
                if (complex == null)
                    return true;

                LinearElement[] subSLE;
                LinearElement[] result = complex.GetSubProfileElements();
                subSLE = result;

                foreach (var element in subSLE)
                    {
                    ProfileLineString pPolyline = element as ProfileLineString;
                    LineString polyline = element as LineString;
                    ProfileLine pLine = element as ProfileLine;
                    Line line = element as Line;

                    areEntitiesLinesOrLineStrings = areEntitiesLinesOrLineStrings && ((pPolyline != null) || (polyline != null) || (pLine != null) || (line != null));
                    if (!areEntitiesLinesOrLineStrings)
                        break;
                    }
                if (areEntitiesLinesOrLineStrings)
                    {
                    if (subSLE.Length == 1)
                        {
                        if ((subSLE[0] is ProfileLine) || (subSLE[0] is Line))
                            return true;
                        }
                    return false;
                    }
                }
            return true;
            }

        /// <summary>
        /// True for non-complex geometry. A complex needs at least two components, and each joint
        /// must be connected in XY within p2pTolerance and tangent under the default tolerance. A
        /// joint tangent only under angularTolerance still passes and sets correctionOfTangent. A
        /// single-component complex returns false.
        /// </summary>
        public static bool CheckContinuity(LinearEntity2d linearEntity2d, double p2pTolerance, double angularTolerance, out bool correctionOfTangent)
            {
            LinearComplex complex = linearEntity2d.Geometry as LinearComplex;
            correctionOfTangent = false;
            if (complex != null)
                {
                LinearElement[] subSLE = complex.GetSubLinearElements();
                int numberOfHorizontalElements = subSLE.Length;
                if (numberOfHorizontalElements > 1)
                    {
                    for (int iHoriz = 0; iHoriz < numberOfHorizontalElements - 1; iHoriz++)
                        {
                        if (!elementsConnected(subSLE[iHoriz], subSLE[iHoriz + 1], p2pTolerance))
                            {
                            return false;
                            }
                        if (!horizontalElementsTangential(subSLE[iHoriz], subSLE[iHoriz + 1]))
                            {
                            if (!horizontalElementsTangential(subSLE[iHoriz], subSLE[iHoriz + 1], angularTolerance))
                                {
                                return false;
                                }
                            else
                                correctionOfTangent = true;
                            }
                        }
                    }
                else
                    {
                    return false;
                    }
                }
            return true;
            }

        /// <summary>
        /// Profile PI test. Non-complex geometry passes. A complex needs at least two components
        /// and no adjacent arc–arc or parabola–parabola pair, and every joint must be connected and
        /// slope-continuous. A joint passing only the looser slope tolerance sets
        /// correctionOfTangent.
        /// </summary>
        public static bool IsProfilePIBased(LinearEntity2d linearEntity2d, double p2pTolerance, double allowedSlopeTolerance, out bool correctionOfTangent)
            {
            ProfileComplex complex = linearEntity2d.Geometry as ProfileComplex;
            correctionOfTangent = false;
            if (complex != null)
                {
                ProfileElement[] subSLE = complex.GetSubProfileElements();
                int numberOfVerticalElements = subSLE.Length;
                if (numberOfVerticalElements > 1)
                    {
                    for (int iHoriz = 0; iHoriz < numberOfVerticalElements - 1; iHoriz++)
                        {
                        if ((subSLE[iHoriz] is ProfileCircularArc) && (subSLE[iHoriz + 1] is ProfileCircularArc))
                            return false;
                        }
                    for (int iHoriz = 0; iHoriz < numberOfVerticalElements - 1; iHoriz++)
                        {
                        if ((subSLE[iHoriz] is ProfileParabola) && (subSLE[iHoriz + 1] is ProfileParabola))
                            return false;
                        }
                    for (int iHoriz = 0; iHoriz < numberOfVerticalElements - 1; iHoriz++)
                        {
                        if (!elementsConnected(subSLE[iHoriz], subSLE[iHoriz + 1], p2pTolerance))
                            {
                            return false;
                            }
                        if (!profileElementsTangential(subSLE[iHoriz], subSLE[iHoriz + 1]))
                            {
                            if (!profileElementsTangential(subSLE[iHoriz], subSLE[iHoriz + 1], allowedSlopeTolerance))
                                {
                                return false;
                                }
                            else
                                correctionOfTangent = true;
                            }
                        }
                    }
                else
                    {
                    return false;
                    }
                }

            return true;
            }

        /// <summary>
        /// Returns false for every input.
        /// </summary>
        public bool IsTooManyHorizontalElementsToRule(LinearEntity2d linearEntity2d, bool relaxFlag)
            {
            return false;
            }

        /// <summary>
        /// Returns false for every input, like the horizontal variant.
        /// </summary>
        public bool IsTooManyVerticalElementsToRule(LinearEntity2d linearEntity2d, bool relaxFlag)
            {
            return false;
            }

        /// <summary>
        /// True only for a LinearComplex whose components are all spirals, an empty one included.
        /// Any other geometry gives false.
        /// </summary>
        private bool IsHorizontalTooComplexToRule(LinearEntity2d linearEntity2d, bool relaxFlag)
            {
            bool isTooComplex = false;
            LinearComplex complex = linearEntity2d.Geometry as LinearComplex;
            if (complex != null)
                {
                LinearElement[] subSLE = complex.GetSubLinearElements();
                isTooComplex = true;
                for (int iHoriz = 0; iHoriz < subSLE.Length; iHoriz++)
                    {
                    if (!(subSLE[iHoriz] is Bentley.RalmeNo.LinearGeometry.Spiral))
                        isTooComplex = false;
                    }
                }
            return isTooComplex;
            }

        /// <summary>
        /// Returns false for every input.
        /// </summary>
        public static bool IsTooManyElementsToImport(LinearEntity2d linearEntity2d)
            {
            return false;
            }

        /// <summary>
        /// With persist set, the call runs inside bulk mode and ends with PersistBulk. activateRule
        /// reaches BuildRuleFromGeometry unchanged and is negated there.
        /// </summary>
        public BaseLinearEntity2dRule RuleLinearEntity(IObjectSpace objectSpace, GeometricModel geometricModel, PlanSpace planSpace, LinearEntity2dInPlan linearEntity, bool activateRule, bool persist)
            {
            CivilModel civilModel = geometricModel.CivilModel;

            if (persist)
                {
                objectSpace.StartBulkMode();
                }
            ComplexRuleEntry.DirectionEnum[] compDirections = null;

            BaseLinearEntity2dRule rule = this.BuildRuleFromGeometry(objectSpace, civilModel, planSpace.GetLinearEntity2dInPlanFactory(), linearEntity, activateRule, out compDirections);
            if (persist)
                {
                objectSpace.PersistBulk();
                }
            return rule;
            }

        /// <summary>
        /// Profile shortcut that always uses bulk mode.
        /// </summary>
        public BaseLinearEntity2dRule RuleLinearEntity(IObjectSpace objectSpace, GeometricModel geometricModel, LongSectionSpace entitylongSectionSpace, ProfileEntity profileEntity, bool activateRule)
            {
            return RuleLinearEntity(objectSpace, geometricModel, entitylongSectionSpace, profileEntity, activateRule, true);
            }

        /// <summary>
        /// Calls CreateRulesInternal directly, so true reaches the context unnegated and the rules
        /// get RuleState.Activate. No bulk mode is used.
        /// </summary>
        public BaseLinearEntity2dRule RuleLinearEntity(IObjectSpace objectSpace, GeometricModel geometricModel, LinearEntity2dInPlan linearEntity, ILinearEntity2dFactory factory)
        {
            ComplexRuleEntry.DirectionEnum[] compDirections = null;
            return CreateRulesInternal(objectSpace, geometricModel.CivilModel, factory, linearEntity, true, false, out compDirections);//passing activeRule as false by default (preserve this change)
        }

        /// <summary>
        /// Every point entry the helper makes is created here, so the ignore-shift flag applies to
        /// each one.
        /// </summary>
        private PointEntry CreateInTwoDSpace(TwoDSpace space, G3DPoint_P3d pt)
            {
            PointEntry pntEntry = PointEntry.CreateInTwoDSpace(space, pt);
            if (m_ignoreShiftOnNextPersist)
                {
                pntEntry.PointElement.IgnoreShiftOnNextPersist();
                }
            return pntEntry;
            }

        public bool IgnoreShiftOnNextPersist
            {
            get { return m_ignoreShiftOnNextPersist; }
            set { m_ignoreShiftOnNextPersist = value; }
            }

        /// <summary>
        /// Profile entry point with optional bulk mode. An entity marked to ignore shift is ruled
        /// by a copy of this helper.
        /// </summary>
        public BaseLinearEntity2dRule RuleLinearEntity(IObjectSpace objectSpace, GeometricModel geometricModel, LongSectionSpace entitylongSectionSpace, ProfileEntity profileEntity, bool activateRule, bool persist)
            {
            ProfileEntity element = profileEntity;
            CivilModel civilModel = geometricModel.CivilModel;
            BaseLinearEntity2dRule rule = null;
            if (persist)
                {
                objectSpace.StartBulkMode();
                }
            BaseProfileEntityFactory factory = entitylongSectionSpace.GetProfileEntityFactory();
            ComplexRuleEntry.DirectionEnum[] compDirections = null;
            // The copy has ignore-shift on and uses a wrapping factory, so new point entries and
            // new profile entities carry the same mark. This helper's own flag is left untouched.
            if (element.IsIgnoreShiftOnNextPersist())
                {
                AddCivilRulesToExistingGeometryHelper helper = new AddCivilRulesToExistingGeometryHelper(this);
                factory = new IgnoreShiftProfileEntityFactory(factory);
                helper.IgnoreShiftOnNextPersist = true;
                rule = helper.BuildRuleFromGeometry(objectSpace, civilModel, factory, element, activateRule, out compDirections);
                }
            else
                {
                rule = this.BuildRuleFromGeometry(objectSpace, civilModel, factory, element, activateRule, out compDirections);
                }
            if (persist)
                {
                objectSpace.PersistBulk();
                }

            return rule;
            }

        /// <summary>helper class to get around factory</summary>
        private class IgnoreShiftProfileEntityFactory : BaseProfileEntityFactory
            {
            /// <summary>
            /// The wrapped factory does the creation. The wrapper marks each new entity to ignore
            /// shift and forwards the two properties.
            /// </summary>
            private BaseProfileEntityFactory m_factory;

            /// <summary>Initializes a new instance of the IgnoreShiftProfileEntityFactory class.</summary>
            /// <param name="factory">The factory.</param>
            public IgnoreShiftProfileEntityFactory(BaseProfileEntityFactory factory)
                {
                m_factory = factory;
                }

            public override ProfileEntity CreateProfileEntity(ProfileElement profileElement)
                {
                ProfileEntity entity = m_factory.CreateProfileEntity(profileElement);
                entity.IgnoreShiftOnNextPersist();
                return entity;
                }

            /// <summary>Gets a value indicating whether closed plan geometry is created. True, if closed plan geometry will be created.</summary>
            /// <value>A value indicating whether closed plan geometry is created.</value>
            public override bool IsClosedPlanGeometry
                {
                get { return m_factory.IsClosedPlanGeometry; }
                }

            /// <summary>Gets the extend of section space. Can be used to create maximum extend of section space.</summary>
            /// <value>The extend of section space.</value>
            public override double SectionSpaceExtent
                {
                get { return m_factory.SectionSpaceExtent; }
                }
            }

        /// <summary>
        /// Passes the components through LinearComplex.Create1 with the point tolerance and reads
        /// them back from the result. When Create1 returns null, the input array is returned
        /// unchanged.
        /// </summary>
        private Bentley.RalmeNo.LinearGeometry.LinearElement[] OrientComponents(Bentley.RalmeNo.LinearGeometry.LinearElement[] cplxComponents)
            {
            Bentley.RalmeNo.LinearGeometry.LinearComplex tempComplex = Bentley.RalmeNo.LinearGeometry.LinearComplex.Create1(cplxComponents, true, true, Bentley.RalmeNo.LinearGeometry.ComparisonHelpers.POINT_TOLERANCE);
            if (tempComplex != null)
                return tempComplex.GetSubLinearElements();

            return cplxComponents;
            }

        /// <summary>
        /// Profile counterpart of the plan explode step. Line strings become lines, components
        /// shorter than the point tolerance are dropped, and any component whose start X exceeds
        /// its end X is reversed.
        /// </summary>
        private ProfileElement[] ExplodeProfileLinestringAndFilterOutNullLengthAndOrientComponent(ProfileElement[] cplxComponents)
            {
            List<ProfileElement> newCplxComponents = new List<ProfileElement>(cplxComponents.Length);

            foreach (Bentley.RalmeNo.LinearGeometry.ProfileElement element in cplxComponents)
                {
                Bentley.RalmeNo.LinearGeometry.ProfileLineString polyLine = element as Bentley.RalmeNo.LinearGeometry.ProfileLineString;
                if (polyLine != null)
                    {
                    for (int iVertex = 1; iVertex < polyLine.VerticesCount; iVertex++)
                        {
                        G3DPoint_P3d startPoint = polyLine.Vertex(iVertex - 1);
                        G3DPoint_P3d endPoint = polyLine.Vertex(iVertex);
                        Bentley.RalmeNo.LinearGeometry.ProfileLine newLine = new Bentley.RalmeNo.LinearGeometry.ProfileLine(startPoint, endPoint);
                        if (newLine.Length >= Bentley.RalmeNo.LinearGeometry.ComparisonHelpers.POINT_TOLERANCE)
                            {
                            newCplxComponents.Add(newLine);
                            }
                        }
                    }
                else
                    {
                    if (element.Length >= Bentley.RalmeNo.LinearGeometry.ComparisonHelpers.POINT_TOLERANCE)
                        {
                        newCplxComponents.Add(element);
                        }
                    }
                }
            List<ProfileElement> outputCplxComponents = new List<ProfileElement>();
            foreach (var element in newCplxComponents)
                {
                Bentley.RalmeNo.LinearGeometry.ProfileElement pElement = element;
                if (pElement != null)
                    {
                    // Reversal goes through a one-element ProfileComplex. A parabola running from
                    // X 200 to X 100 comes back running from 100 to 200.
                    if (pElement.StartPoint.Coordinates.X > pElement.EndPoint.Coordinates.X)
                        {
                        Bentley.RalmeNo.LinearGeometry.ProfileComplex tempComplex = new Bentley.RalmeNo.LinearGeometry.ProfileComplex(new List<Bentley.RalmeNo.LinearGeometry.ProfileElement>() { pElement }.ToArray());
                        tempComplex.Reverse();
                        pElement = tempComplex.GetSubProfileElements().First();
                        }
                    outputCplxComponents.Add(pElement);
                    }
                }
            newCplxComponents = outputCplxComponents;
            return newCplxComponents.ToArray();
            }


        /// <summary>
        /// Explodes line strings into lines and drops components shorter than the point tolerance.
        /// With mergeColinearLines, a line that is tangent to and connected with the previous kept
        /// line replaces it by one line spanning both.
        /// </summary>
        private LinearElement[] ExplodeLinestringAndFilterOutNullLengthAndOrientComponent(LinearElement[] cplxComponents, bool mergeColinearLines)
            {
            List<LinearElement> newCplxComponents = new List<LinearElement>(cplxComponents.Length);

            foreach (LinearElement element in cplxComponents)
                {
                LineString polyLine = element as LineString;
                if (polyLine != null)
                    {
                    for (int iVertex = 1; iVertex < polyLine.VerticesCount; iVertex++)
                        {
                        G3DPoint_P3d startPoint = polyLine.Vertex(iVertex - 1);
                        G3DPoint_P3d endPoint = polyLine.Vertex(iVertex);
                        Line newLine = Line.Create1(startPoint, endPoint);
                        if (newLine != null && newLine.Length >= Bentley.RalmeNo.LinearGeometry.ComparisonHelpers.POINT_TOLERANCE)
                            {
                            newCplxComponents.Add(newLine);
                            }
                        }
                    }
                else
                    {
                    if (element.Length >= Bentley.RalmeNo.LinearGeometry.ComparisonHelpers.POINT_TOLERANCE)
                        {
                        newCplxComponents.Add(element);
                        }
                    }
                }
            if (!mergeColinearLines)
                return newCplxComponents.ToArray();

            List<LinearElement> outputCplxComponents = new List<LinearElement>(cplxComponents.Length);
            LinearElement prevElement = null;
            // Example: (0,0)–(1,0) followed by (1,0)–(3,0) becomes one line (0,0)–(3,0).
            foreach (LinearElement element in newCplxComponents)
                {
                if ((prevElement != null) &&
                    (element is Line) &&
                    (elementsTangential(prevElement, element) &&
                    elementsConnected(prevElement, element)))
                    {
                    Line newLine = Line.Create1(prevElement.StartPoint.Coordinates, element.EndPoint.Coordinates);
                    outputCplxComponents[outputCplxComponents.Count - 1] = newLine;
                    prevElement = newLine;
                    }
                else
                    {
                    outputCplxComponents.Add(element);
                    // After a non-line, prevElement becomes null, so a line that follows an arc or
                    // spiral is not merged with it.
                    prevElement = element as Line;
                    }
                }
            newCplxComponents = outputCplxComponents;
            return newCplxComponents.ToArray();
            }

        private class SnapPointAssociatorWrapper
            {
            private AddCivilRulesToExistingGeometryHelper m_helper;

            public SnapPointAssociatorWrapper(AddCivilRulesToExistingGeometryHelper helper)
                {
                m_helper = helper;
                }

            /// <summary>
            /// Persists a position rule tying pointEntity to a keypoint of the snap target at the
            /// given coordinates, with the civil model taken from the snap's space. The target must
            /// be a LinearEntity for the cast.
            /// </summary>
            public void SetPointSnap(G3DPoint_P3d pointCoordinates, SnapPointInfo snapInfo, IObjectTracker objectSpace, PointEntity2d pointEntity)
                {
                Pnt2dToLinElemPositionRule positionRule = new Pnt2dToLinElemPositionRule(snapInfo.Space.GeometricModel.CivilModel, (LinearEntity)snapInfo.Target, pointCoordinates, new OptionEntry<SnapPositionType>(SnapPositionType.Keypoint), 2, pointEntity, false, true);
                objectSpace.PersistChanges(positionRule);
                }
            }

        /// <summary>
        /// One PI of a sequence: its point, the curve at it (or the line at either end), and the
        /// elements used as back and ahead transitions.
        /// </summary>
        private class PIElement
            {
            public PIElement(LinearElement el, G3DPoint_P3d pt, LinearElement aheadTr = null, LinearElement backTr = null)
                {
                this.FilletElement = el;
                this.PIPoint = pt;
                this.AheadTransitionElement = aheadTr;
                this.BackTransitionElement = backTr;
                }
            public Bentley.RalmeNo.LinearGeometry.LinearElement AheadTransitionElement { get; private set; }
            public Bentley.RalmeNo.LinearGeometry.LinearElement BackTransitionElement { get; private set; }
            public Bentley.RalmeNo.LinearGeometry.LinearElement FilletElement { get; private set; }
            public G3DPoint_P3d PIPoint { get; private set; }
            }

        /// <summary>
        /// Ordered PI list for a plan complex: the start point, one PI per group of up to three
        /// adjacent arcs or spirals, and the end point. Construction empties the list on any
        /// pattern it cannot express, and Create turns an empty list into null.
        /// </summary>
        private class PISequence : List<PIElement>
            {
            IObjectTracker m_objectSpace;
            PlanSpace m_planSpace;
            List<LinearElement> m_subElements;
            /// <summary>
            /// Largest group turned into one PI: transition, arc, transition.
            /// </summary>
            private const int MAXFILLETCOMPONENTCOUNT = 3;

            /// <summary>
            /// Turns the group of number curve components starting at startIndex into one PI,
            /// choosing the fillet arc and its transitions. Returns false when the group is too
            /// long or when the chosen fillet is not a circular arc.
            /// </summary>
            bool HandleFilletSequence(int startIndex, int number)
                {
                if (number > MAXFILLETCOMPONENTCOUNT)
                    {
                    // currently only simple linear elements within a cluster of fillets are supported for PI based representations
                    return false;
                    }

                Bentley.RalmeNo.LinearGeometry.LinearElement backElement = null;
                Bentley.RalmeNo.LinearGeometry.LinearElement aheadElement = null;
                int filletIndex;
                // Three components: the middle one is the fillet, and the outer ones are its back
                // and ahead transitions.
                if (number == MAXFILLETCOMPONENTCOUNT)
                    {
                    backElement = m_subElements[startIndex];
                    aheadElement = m_subElements[startIndex + number - 1];
                    filletIndex = startIndex + 1;
                    }
                else if (number == 1)
                    {
                    // A single component is the fillet and has no transitions.
                    filletIndex = startIndex;
                    }
                else
                    {
                    // Two components: a side that is not an arc becomes the transition; between
                    // two arcs, the smaller radius is the fillet. Example: radii 300 then 200 make
                    // the second arc the fillet and the first its back transition.
                    Bentley.RalmeNo.LinearGeometry.CircularArc cArcFirst = m_subElements[startIndex] as Bentley.RalmeNo.LinearGeometry.CircularArc;
                    Bentley.RalmeNo.LinearGeometry.CircularArc cArcSecond = m_subElements[startIndex + number - 1] as Bentley.RalmeNo.LinearGeometry.CircularArc;
                    if (cArcFirst == null)
                        {
                        filletIndex = startIndex + 1;
                        }
                    else if (cArcSecond == null)
                        {
                        filletIndex = startIndex;
                        }
                    else if (cArcFirst.Radius > cArcSecond.Radius)
                        {
                        filletIndex = startIndex + 1;
                        }
                    else
                        {
                        filletIndex = startIndex;
                        }
                    aheadElement = (filletIndex == startIndex) ? m_subElements[startIndex + number - 1] : null;
                    backElement = (filletIndex == startIndex + 1) ? m_subElements[startIndex] : null;
                    }

                // The PI is where the line through the group's start along its start tangent meets
                // the line through its end along its end tangent.
                G3DPoint_P3d backPt = m_subElements[startIndex].StartPoint.Coordinates;
                DVector3d backTangVec = m_subElements[startIndex].StartPoint.TangentVector;
                G3DPoint_P3d aheadPt = m_subElements[startIndex + number - 1].EndPoint.Coordinates;
                DVector3d aheadTangVec = m_subElements[startIndex + number - 1].EndPoint.TangentVector;

                double ipReturnX;
                double ipReturnY;
                BCMath.IntersectLineWithLine2d(out ipReturnX, out ipReturnY,
                                backPt.X, backPt.Y,
                                backPt.X + backTangVec.X, backPt.Y + backTangVec.Y,
                                aheadPt.X, aheadPt.Y,
                                aheadPt.X + aheadTangVec.X, aheadPt.Y + aheadTangVec.Y);

                G3DPoint_P3d ippt = new G3DPoint_P3d(ipReturnX, ipReturnY);

                // A lone spiral, or a group whose chosen fillet is a spiral, fails here and
                // empties the sequence.
                var filletCarc = m_subElements[filletIndex] as Bentley.RalmeNo.LinearGeometry.CircularArc;
                if (filletCarc == null)
                    {
                    return false;
                    }

                PIElement piCreatorElement = new PIElement(filletCarc, ippt, aheadElement, backElement);
                this.Add(piCreatorElement);
                return true;
                }

            /// <summary>
            /// Returns null when construction emptied the list, meaning the complex cannot be
            /// rebuilt from PIs.
            /// </summary>
            public static PISequence Create(LinearComplex linearComplexEl, IObjectTracker objectSpace, PlanSpace planSpace)
                {
                PISequence retVal = new PISequence(linearComplexEl, objectSpace, planSpace);
                if (retVal.Count != 0)
                    return retVal;
                return null;
                }
            /// <summary>
            /// Scans the components once, counting adjacent arcs and spirals. A group is closed
            /// when a non-curve follows, when three accumulate, or at the end. Example: line,
            /// spiral, arc, spiral, line closes the group at the second spiral and yields start,
            /// PI, end.
            /// </summary>
            PISequence(LinearComplex linearComplexEl, IObjectTracker objectSpace, PlanSpace planSpace)
                {
                this.m_objectSpace = objectSpace;
                this.m_planSpace = planSpace;
                this.m_subElements = new List<LinearElement>(linearComplexEl.GetSubLinearElements());

                int numberOfSpecAdjacentElements = 0;
                LinearElement prevEl = null;
                for (int i = 0; i < m_subElements.Count; i++)
                    {
                    LinearElement subEle = m_subElements[i];
                    // The first component must not be a curve; its start point becomes the first
                    // PI.
                    if (i == 0)
                        {
                        G3DPoint_P3d point = subEle.StartPoint.Coordinates;
                        if ((subEle is Bentley.RalmeNo.LinearGeometry.CircularArc) || (subEle is Bentley.RalmeNo.LinearGeometry.Spiral))
                            {
                            this.Clear();
                            return;
                            }

                        PIElement pi = new PIElement(subEle, point);
                        this.Add(pi);
                        }

                    bool sequenceBreaks = false;

                    bool currElHasFillet = (subEle is Bentley.RalmeNo.LinearGeometry.CircularArc) || (subEle is Bentley.RalmeNo.LinearGeometry.Spiral);
                    if (currElHasFillet)
                        {
                        // A curvature sign change between neighbours, or two spirals touching,
                        // empties the sequence, so a reverse curve or a spiral–spiral joint rules
                        // out the PI path.
                        if (prevEl != null && ((subEle.StartPoint.Curvature * prevEl.EndPoint.Curvature < 0) || ((prevEl is Bentley.RalmeNo.LinearGeometry.Spiral) && (subEle is Bentley.RalmeNo.LinearGeometry.Spiral))))
                            {
                            sequenceBreaks = true;
                            }
                        }
                    if (sequenceBreaks)
                        {
                        this.Clear();
                        return;
                        }
                    if (currElHasFillet && !sequenceBreaks)
                        {
                        numberOfSpecAdjacentElements += 1;
                        }
                    else
                        {
                        // A non-curve component closes the pending group, which began count
                        // components earlier.
                        if ((numberOfSpecAdjacentElements > 0) && !HandleFilletSequence(i - numberOfSpecAdjacentElements, numberOfSpecAdjacentElements))
                            {
                            this.Clear();
                            return;
                            }
                        if (sequenceBreaks)
                            numberOfSpecAdjacentElements = 1;
                        else
                            numberOfSpecAdjacentElements = 0;
                        }
                    // At the last component, any pending group is closed and the end point added.
                    // A curve as last component empties the sequence.
                    if (i == m_subElements.Count - 1)
                        {
                        if ((numberOfSpecAdjacentElements > 0) && !HandleFilletSequence(i - numberOfSpecAdjacentElements + 1, numberOfSpecAdjacentElements))
                            {
                            this.Clear();
                            return;
                            }
                        G3DPoint_P3d point = subEle.EndPoint.Coordinates;
                        if ((subEle is Bentley.RalmeNo.LinearGeometry.CircularArc) || (subEle is Bentley.RalmeNo.LinearGeometry.Spiral))
                            {
                            this.Clear();
                            return;
                            }

                        PIElement pi = new PIElement(subEle, point);
                        this.Add(pi);
                        }
                    else if (numberOfSpecAdjacentElements == MAXFILLETCOMPONENTCOUNT)
                        {
                        // A group that reaches three components is closed at once, so no group
                        // exceeds MAXFILLETCOMPONENTCOUNT.
                        if (!HandleFilletSequence(i - MAXFILLETCOMPONENTCOUNT + 1, MAXFILLETCOMPONENTCOUNT))
                            {
                            this.Clear();
                            return;
                            }
                        numberOfSpecAdjacentElements = 0;
                        }
                    prevEl = subEle;
                    }
                }

            /// <summary>
            /// Reads the radius and transition definitions of the PI at index.
            /// </summary>
            PIParameters GetPIParameters(int index)
                {
                return new PIParameters(index, this);
                }

            /// <summary>
            /// Seeds a ComplexPIHelper with the first two PI points, then adds each following point
            /// with the radius and transitions of the PI before it. Returns the entities of the
            /// persisted complex rule. Example: start, PI1, end adds one point, end, carrying PI1's
            /// fillet.
            /// </summary>
            public LinearEntity2dInPlan[] BuildComplexWithRuledEntities()
                {
                ComplexByPIRuleController ctrl = new ComplexByPIRuleController();

                PointEntry[] pointEntries = new PointEntry[2];
                PIElement first = this[0];
                PIElement second = this[1];

                pointEntries.SetValue(PointEntry.CreateInTwoDSpace(m_planSpace, first.PIPoint), 0);
                pointEntries.SetValue(PointEntry.CreateInTwoDSpace(m_planSpace, second.PIPoint), 1);

                Bentley.RalmeNo.Model.CivilModel civlModel = m_planSpace.GeometricModel.CivilModel;
                ComplexPIHelper helper = new ComplexPIHelper(this.m_objectSpace, civlModel, CreatePointHolderEntries(pointEntries, m_planSpace, ctrl), null, null, null, m_planSpace.GetPointEntity2dFactory(), m_planSpace.GetLinearEntity2dInPlanFactory(), m_planSpace.GetLinearEntity2dInPlanFactory(), m_planSpace.GetConstrainedPointEntity2dFactory());
                // j is the PI whose parameters are used, and the point added is the one after it;
                // the first two points are only used for seeding.
                for (int j = 1; j < Count - 1; j++)
                    {
                    PIElement curr = this[j + 1];
                    PointEntryHolder point = PointEntryHolder.CreateFromShallowCopy(PointEntry.CreateInTwoDSpace(m_planSpace, curr.PIPoint), ctrl);
                    PIParameters piParams = GetPIParameters(j);
                    helper.AddPI(m_objectSpace, civlModel, point, piParams.Radius, piParams.BackTransition, piParams.AheadTransition, m_planSpace.GetPointEntity2dFactory(), m_planSpace.GetLinearEntity2dFactory(), m_planSpace.GetConstrainedPointEntity2dFactory());
                    helper.UpdateLastPITransition(m_objectSpace, piParams.Radius, piParams.BackTransition, piParams.AheadTransition, m_planSpace.GetLinearEntity2dInPlanFactory(), m_planSpace.GetConstrainedPointEntity2dFactory());
                    }
                ComplexLinElemToLinearEntity2dRule civilRule = helper.ConstructComplexLinElemToLinearEntity2dRule(null, m_planSpace.GetLinearEntity2dInPlanFactory());
                helper.PersistComplex();

                return civilRule.LinearEntity2dInPlanList.ToArray();
                }

            /// <summary>
            /// Radius and transition entries derived from one PI; a missing transition stays
            /// default.
            /// </summary>
            private class PIParameters
                {
                public RadiusEntry Radius;
                public TransitionDefinition BackTransition = new TransitionDefinition();
                public TransitionDefinition AheadTransition = new TransitionDefinition();

                public PIParameters(int indexOfPi, PISequence sequence)
                    {
                    PIElement pi = sequence[indexOfPi];
                    var filletCarc = (pi.FilletElement as Bentley.RalmeNo.LinearGeometry.CircularArc);
                    // Interior PIs hold the fillet arc chosen by HandleFilletSequence. Its radius
                    // is also passed into each spiral transition.
                    this.Radius = RadiusEntry.CreateForUI(filletCarc.Radius);
                    if (pi.BackTransitionElement != null)
                        {
                        var element = pi.BackTransitionElement;
                        var backSpiralEl = element as Bentley.RalmeNo.LinearGeometry.Spiral;
                        if (backSpiralEl != null)
                            {
                            // Uses the spiral's constant only when the parameter is preferred and
                            // the spiral is not Bess single. Otherwise it uses the length, or Xs
                            // for a Bess single spiral.
                            TransitionDefinitionMethod method = !PreferSpiralParameter() || (backSpiralEl.SpiralType == Bentley.RalmeNo.LinearGeometry.SpiralType.BessSingleSpiral) ? TransitionDefinitionMethod.SpiralLength : TransitionDefinitionMethod.SpiralParameter;
                            Entry one = null;
                            if (method == TransitionDefinitionMethod.SpiralParameter)
                                {
                                one = DoubleEntry.CreateForUI(backSpiralEl.Constant);
                                }
                            else
                                {
                                one = DistanceEntry.CreateForUI(backSpiralEl.SpiralType == Bentley.RalmeNo.LinearGeometry.SpiralType.BessSingleSpiral ? backSpiralEl.Xs : backSpiralEl.Length);
                                }
                            this.BackTransition = new TransitionDefinition(method, one, RadiusEntry.CreateForUI(filletCarc.Radius));
                            this.BackTransition.SetSpiralType(backSpiralEl.SpiralType);
                            }
                        else
                            {
                            Bentley.RalmeNo.LinearGeometry.CircularArc backArcEl = element as Bentley.RalmeNo.LinearGeometry.CircularArc;
                            if (backArcEl != null)
                                {
                                // An arc used as transition gives a curve-length transition with
                                // that arc's own length and radius.
                                this.BackTransition = new TransitionDefinition(TransitionDefinitionMethod.CurveLength, DistanceEntry.CreateForUI(element.Length), RadiusEntry.CreateForUI(backArcEl.Radius));
                                }
                            }
                        }
                    if (pi.AheadTransitionElement != null)
                        {
                        var element = pi.AheadTransitionElement;
                        var aheadSpiralEl = element as Bentley.RalmeNo.LinearGeometry.Spiral;
                        if (aheadSpiralEl != null)
                            {
                            TransitionDefinitionMethod method = !PreferSpiralParameter() || (aheadSpiralEl.SpiralType == Bentley.RalmeNo.LinearGeometry.SpiralType.BessSingleSpiral) ? TransitionDefinitionMethod.SpiralLength : TransitionDefinitionMethod.SpiralParameter;
                            Entry one = null;
                            if (method == TransitionDefinitionMethod.SpiralParameter)
                                {
                                one = DoubleEntry.CreateForUI(aheadSpiralEl.Constant);
                                }
                            else
                                {
                                one = DistanceEntry.CreateForUI(aheadSpiralEl.SpiralType == Bentley.RalmeNo.LinearGeometry.SpiralType.BessSingleSpiral ? aheadSpiralEl.Xs : aheadSpiralEl.Length);
                                }
                            this.AheadTransition = new TransitionDefinition(method, one, RadiusEntry.CreateForUI(filletCarc.Radius));
                            this.AheadTransition.SetSpiralType(aheadSpiralEl.SpiralType);
                            }
                        else
                            {
                            Bentley.RalmeNo.LinearGeometry.CircularArc aheadArcEl = element as Bentley.RalmeNo.LinearGeometry.CircularArc;
                            if (aheadArcEl != null)
                                {
                                this.AheadTransition = new TransitionDefinition(TransitionDefinitionMethod.CurveLength, DistanceEntry.CreateForUI(element.Length), RadiusEntry.CreateForUI(aheadArcEl.Radius));
                                }
                            }
                        }
                    }
                }
            }

        /// <summary>
        /// Bundles what every plan builder needs: tracker, civil model, plan space, entity factory
        /// and the activation flag.
        /// </summary>
        private struct PlanCreationContext
            {
            internal IObjectTracker ObjectSpace { get; private set; }
            internal CivilModel CivilModel { get; private set; }
            internal PlanSpace PlanSpace { get; private set; }
            bool ActivateRule { get; set; }
            internal ILinearEntity2dFactory LinearEntity2dFactory { get; private set; }

            internal PlanCreationContext(IObjectTracker objectSpace, CivilModel civilModel, PlanSpace planSpace, ILinearEntity2dFactory linearEntity2dFactory, bool activateRule)
                : this()
                {
                CivilModel = civilModel;
                ObjectSpace = objectSpace;
                this.PlanSpace = planSpace;
                ActivateRule = activateRule;
                LinearEntity2dFactory = linearEntity2dFactory;
                }

            internal IConstrainedPointEntity2dFactory GetConstrainedPointEntity2dFactory()
                {
                return this.PlanSpace.GetConstrainedPointEntity2dFactory();
                }

            /// <summary>
            /// Maps the activation flag: true gives Activate, false Deactivate.
            /// </summary>
            internal RuleState RuleState
                {
                get
                    {
                    if (!ActivateRule)
                        return RuleState.Deactivate;
                    return RuleState.Activate;
                    }
                }
            }

        /// <summary>
        /// Profile counterpart of PlanCreationContext, holding a long-section space and a profile
        /// entity factory.
        /// </summary>
        private struct ProfileCreationContext
            {
            internal IObjectTracker ObjectSpace { get; private set; }
            internal CivilModel CivilModel { get; private set; }
            internal LongSectionSpace SectionSpace { get; private set; }

            bool ActivateRule { get; set; }
            internal BaseProfileEntityFactory ProfileEntityFactory { get; private set; }

            internal ProfileCreationContext(IObjectTracker objectSpace, CivilModel civilModel, LongSectionSpace sectionSpace, BaseProfileEntityFactory profileEntityFactory, bool activateRule)
                : this()
                {
                CivilModel = civilModel;
                ObjectSpace = objectSpace;
                this.SectionSpace = sectionSpace;
                ActivateRule = activateRule;
                ProfileEntityFactory = profileEntityFactory;
                }

            internal IConstrainedPointEntity2dFactory GetConstrainedPointEntity2dFactory()
                {
                return this.SectionSpace.GetConstrainedPointEntity2dFactory();
                }

            internal RuleState RuleState
                {
                get
                    {
                    if (!ActivateRule)
                        return RuleState.Deactivate;
                    return RuleState.Activate;
                    }
                }
            }
        #region fixed entity
        /// <summary>
        /// Groups plan components into constructor buckets. Some rule types are built on their own;
        /// others reference the components since the previous bucket and are later built from
        /// neighbouring entities. Example: line, arc, arc, line, with the arcs tangent and turning
        /// the same way and the lines not parallel, gives a line bucket, one fillet bucket over
        /// both arcs, and a line bucket.
        /// </summary>
        private List<ComplexComponentConstructorBucket> GetPlanContructorList(LinearElement[] cplxComponents)
            {
            List<ComplexComponentConstructorBucket> lcstr = new List<ComplexComponentConstructorBucket>();
            for (int i = 0; i < cplxComponents.Length; i++)
                {
                LinearElement element = cplxComponents[i];
                Bentley.RalmeNo.LinearGeometry.CircularArc cArc = element as Bentley.RalmeNo.LinearGeometry.CircularArc;
                Bentley.RalmeNo.LinearGeometry.Line line = element as Bentley.RalmeNo.LinearGeometry.Line;
                Bentley.RalmeNo.LinearGeometry.Spiral spiral = element as Bentley.RalmeNo.LinearGeometry.Spiral;
                // whenever a element that could be bucket separated is found a new bucket is created
                if (i == 0 || (lcstr.Count > 0 && (lcstr[0].RuleType == typeof(SpiralFromElementRule)) || (cArc == null && line == null && spiral == null)))
                    {
                    ComplexComponentConstructorBucket f = null;
                    if (cArc != null)
                        f = new ComplexComponentConstructorBucket(typeof(CircularArcRule));
                    else if (line != null)
                        f = new ComplexComponentConstructorBucket(typeof(LineSegmentRule));
                    else if (spiral != null)
                        {
                        f = new ComplexComponentConstructorBucket(typeof(SpiralFromElementRule));
                        // Two spiral buckets in a row: the earlier one is replaced by a bucket
                        // with no rule type that keeps the same main index.
                        if (lcstr.Count > 0 && lcstr.Last().RuleType == typeof(SpiralFromElementRule))
                            {
                            ComplexComponentConstructorBucket temp = new ComplexComponentConstructorBucket(null);
                            temp.AddAsMainReferenceIndex(lcstr.Last().MainReferenceIndex);
                            lcstr.Remove(lcstr.Last());
                            lcstr.Add(temp);
                            }
                        }
                    else
                        f = new ComplexComponentConstructorBucket(null);
                    if (f != null)
                        {
                        f.AddAsMainReferenceIndex(i);
                        lcstr.Add(f);
                        }
                    continue;
                    }
                LinearElement previousElement = cplxComponents[i - 1];
                // A spiral that is the last component gets its own spiral bucket.
                if (i == cplxComponents.Length - 1)
                    {
                    ComplexComponentConstructorBucket f = null;
                    if (spiral != null)
                        {
                        f = new ComplexComponentConstructorBucket(typeof(SpiralFromElementRule));
                        }
                    if (f != null)
                        {
                        f.AddAsMainReferenceIndex(i);
                        lcstr.Add(f);
                        continue;
                        }
                    }
                ComplexComponentConstructorBucket lastCcBucket = lcstr.Last();
                bool isHandReversed;
                // Tangency here tolerates a reversed second tangent but reports it. The break test
                // below treats that reversal as a break.
                bool tangent = elementsTangential(previousElement, element, out isHandReversed);
                bool connected = elementsConnected(previousElement, element);
                // When the previous component is a spiral, this flag says whether the spiral's end
                // suits the current component: a non-zero end radius before an arc, a zero end
                // radius before a line. In every other case it stays true.
                bool spiralRadZero = true;
                if (cplxComponents[i - 1] is Bentley.RalmeNo.LinearGeometry.Spiral)
                    {
                    if (cArc != null)
                        spiralRadZero = (cplxComponents[i - 1] as Bentley.RalmeNo.LinearGeometry.Spiral).EndRadius != 0;
                    else if (line != null)
                        spiralRadZero = (cplxComponents[i - 1] as Bentley.RalmeNo.LinearGeometry.Spiral).EndRadius == 0;
                    }
                // A break occurs for a kink, a gap or a reversed direction. It also occurs for a
                // spiral end that does not suit the component, unless the last bucket is a fillet.
                if ((!tangent || !connected || !(lastCcBucket.IsFillet || spiralRadZero)) || isHandReversed)
                    {
                    ComplexComponentConstructorBucket f = null;
                    if (cArc != null)
                        {
                        // A spiral just before the break gets its own spiral bucket first.
                        if (cplxComponents[i - 1] is Bentley.RalmeNo.LinearGeometry.Spiral)
                            {
                            f = new ComplexComponentConstructorBucket(typeof(SpiralFromElementRule));
                            f.AddAsMainReferenceIndex(i - 1);
                            lcstr.Add(f);
                            }
                        f = new ComplexComponentConstructorBucket(typeof(CircularArcRule));
                        }
                    else if (line != null)
                        {
                        if (cplxComponents[i - 1] is Bentley.RalmeNo.LinearGeometry.Spiral)
                            {
                            f = new ComplexComponentConstructorBucket(typeof(SpiralFromElementRule));
                            f.AddAsMainReferenceIndex(i - 1);
                            lcstr.Add(f);
                            }
                        f = new ComplexComponentConstructorBucket(typeof(LineSegmentRule));
                        }
                    if (f != null)
                        {
                        f.AddAsMainReferenceIndex(i);
                        // Buckets opened after a break are marked unconnected, so
                        // ProcessFixEntityForPlan does not snap them to the previous entity.
                        f.IsConnected = false;
                        lcstr.Add(f);
                        continue;
                        }
                    }
                // A spiral that continues smoothly gets no bucket of its own. It becomes a
                // reference of the next line or arc bucket, whose range starts after the last
                // bucket's last reference.
                if (spiral == null)
                    {
                    if (line != null)
                        {
                        ComplexComponentConstructorBucket f = null;
                        // A line after a fillet or line bucket is a free-standing segment. After
                        // anything else it is built from that element, taking the components in
                        // between as references.
                        if (lastCcBucket.IsFillet || lastCcBucket.IsLine)
                            {
                            f = new ComplexComponentConstructorBucket(typeof(LineSegmentRule));
                            f.AddAsMainReferenceIndex(i);
                            }
                        else
                            {
                            f = new ComplexComponentConstructorBucket(typeof(LineFromElementRule));
                            for (int index = lastCcBucket.LastReferenceIndex + 1; index < i; index++)
                                f.AddReferenceIndex(index);
                            f.AddAsMainReferenceIndex(i);
                            }
                        if (f != null)
                            lcstr.Add(f);
                        }
                    else if (cArc != null)
                        {
                        ComplexComponentConstructorBucket f = null;
                        // An arc directly after a fillet bucket is a free-standing arc.
                        if (lastCcBucket.IsFillet)
                            {
                            f = new ComplexComponentConstructorBucket(typeof(CircularArcRule));
                            f.AddAsMainReferenceIndex(i);
                            lcstr.Add(f);
                            }
                        else
                            {
                            // The arc may open a fillet when the last bucket is a line. It may
                            // also do so when a single spiral with start radius zero separates it
                            // from the last bucket.
                            bool isLine = lastCcBucket.IsLine;
                            if (!isLine && lastCcBucket.LastReferenceIndex == i - 2 && cplxComponents[i - 1] is Bentley.RalmeNo.LinearGeometry.Spiral)
                                isLine = (cplxComponents[i - 1] as Bentley.RalmeNo.LinearGeometry.Spiral).StartRadius == 0;
                            if (isLine)
                                {
                                int endOfFilletingIndex = -1;
                                // Scans forward from the component after the last bucket, while
                                // joints stay connected and tangential, looking for the closing
                                // line. The scan stops when it has moved more than three
                                // components past the last bucket, or at a pair not valid for a
                                // fillet.
                                for (int index = lastCcBucket.LastReferenceIndex + 1; index < cplxComponents.Length; index++)
                                    {
                                    if (elementsConnected(cplxComponents[index - 1], cplxComponents[index])
                                        && elementsTangential(cplxComponents[index - 1], cplxComponents[index]))
                                        {
                                        isLine = cplxComponents[index] is Bentley.RalmeNo.LinearGeometry.Line;
                                        if (!isLine)
                                            {
                                            // Two positions past the arc, a non-spiral after a
                                            // spiral that ends at radius zero counts as the
                                            // closing straight.
                                            if (index == (i + 2) && cplxComponents[index - 1] is Bentley.RalmeNo.LinearGeometry.Spiral && !(cplxComponents[index] is Bentley.RalmeNo.LinearGeometry.Spiral))

                                                isLine = (cplxComponents[index - 1] as Bentley.RalmeNo.LinearGeometry.Spiral).EndRadius == 0;
                                            }
                                        if (isLine)
                                            {
                                            if (!elementsFullyTangential(cplxComponents[index - 1], cplxComponents[index]))
                                                NotificationManager.OutputStatusMessage(StringLocalizer.Instance.GetLocalizedString("CorrectionOfTangentHasBeenDoneForFilletCreation"));

                                            endOfFilletingIndex = index;
                                            break;
                                            }
                                        if (index - lastCcBucket.LastReferenceIndex > 3 || !ValidForFillet(cplxComponents[index - 1], cplxComponents[index]))
                                            // Spiral and Circular Arcs that are not tangent, have no splitcomplexi
                                            break;
                                        }
                                    else
                                        break;
                                    }
                                bool redirectToFilletRuleCondition = false;
                                if (endOfFilletingIndex != -1)
                                    {
                                    // A fillet is possible when the arc follows the last bucket
                                    // directly or after one component. The closing line must come
                                    // right after the arc, or after one spiral or arc.
                                    if ((i - lastCcBucket.LastReferenceIndex == 1 || i - lastCcBucket.LastReferenceIndex == 2))
                                        {
                                        if (endOfFilletingIndex - i == 2)
                                            {
                                            redirectToFilletRuleCondition = cplxComponents[endOfFilletingIndex - 1] is Bentley.RalmeNo.LinearGeometry.Spiral
                                                || (cplxComponents[endOfFilletingIndex - 1] is Bentley.RalmeNo.LinearGeometry.CircularArc && spiral == null);
                                            }
                                        else
                                            {
                                            redirectToFilletRuleCondition = endOfFilletingIndex - i == 1;
                                            }
                                        }
                                    if (redirectToFilletRuleCondition)
                                        {
                                        var kelement = cplxComponents[lastCcBucket.MainReferenceIndex];
                                        var belement = cplxComponents[endOfFilletingIndex];
                                        // Parallel bounding elements, meaning the last bucket's
                                        // main component and the closing line, rule out the fillet
                                        // bucket.
                                        if (Bentley.RalmeNo.LinearGeometry.ComplexConstructions.Helpers.CheckForParallelElements(kelement, belement, Helpers.DefaultPointToPointTolerance))
                                            redirectToFilletRuleCondition = false;
                                        }
                                    if (redirectToFilletRuleCondition)
                                        {
                                        // Chooses the main arc. Between two arcs, it is the one
                                        // with the larger absolute sweep. Otherwise it is the
                                        // first arc found scanning down from the middle of a
                                        // three-component group, or from the component before the
                                        // closing line.
                                        int spaceBetween = endOfFilletingIndex - (lastCcBucket.LastReferenceIndex + 1);
                                        int mainIndex = i;
                                        if ((spaceBetween == 2) &&
                                            ((cplxComponents[endOfFilletingIndex - 1] is Bentley.RalmeNo.LinearGeometry.CircularArc) &&
                                            (cplxComponents[endOfFilletingIndex - 2] is Bentley.RalmeNo.LinearGeometry.CircularArc)))
                                            {
                                            Bentley.RalmeNo.LinearGeometry.CircularArc endingFilletElement = cplxComponents[endOfFilletingIndex - 1] as Bentley.RalmeNo.LinearGeometry.CircularArc;
                                            Bentley.RalmeNo.LinearGeometry.CircularArc intermediateFilletElement = cplxComponents[endOfFilletingIndex - 2] as Bentley.RalmeNo.LinearGeometry.CircularArc;
                                            if (System.Math.Abs(endingFilletElement.SweepAngle) > System.Math.Abs(intermediateFilletElement.SweepAngle))
                                                {
                                                mainIndex = endOfFilletingIndex - 1;
                                                }
                                            else
                                                {
                                                mainIndex = endOfFilletingIndex - 2;
                                                }
                                            }
                                        else
                                            {
                                            for (int index = (spaceBetween == 3 ? endOfFilletingIndex - 2 : endOfFilletingIndex - 1); index > lastCcBucket.LastReferenceIndex; --index)
                                                {
                                                if (cplxComponents[index] is Bentley.RalmeNo.LinearGeometry.CircularArc)
                                                    {
                                                    mainIndex = index;
                                                    break;
                                                    }
                                                }
                                            }
                                        // Every other arc in the group must sweep at most π/2.
                                        // Otherwise the fillet is abandoned and the arc is built
                                        // from the previous element.
                                        bool allArcsAreLessThan90Degree = true;
                                        for (int index = lastCcBucket.LastReferenceIndex + 1; index < endOfFilletingIndex; ++index)
                                            {
                                            if (index != mainIndex)
                                                {
                                                var arcElement = cplxComponents[index] as Bentley.RalmeNo.LinearGeometry.CircularArc;
                                                if (arcElement != null)
                                                    {
                                                    allArcsAreLessThan90Degree = System.Math.Abs(arcElement.SweepAngle) <= System.Math.PI / 2.0;
                                                    if (!allArcsAreLessThan90Degree)
                                                        break;  // break out of index loop
                                                    }
                                                }
                                            }
                                        if (allArcsAreLessThan90Degree)
                                            {
                                            f = new ComplexComponentConstructorBucket(typeof(FilletRule));
                                            for (int index = lastCcBucket.LastReferenceIndex + 1; index < endOfFilletingIndex; index++)
                                                {
                                                if (index == mainIndex)
                                                    f.AddAsMainReferenceIndex(index);
                                                else
                                                    f.AddReferenceIndex(index);
                                                }
                                            // Jumps past the group so the next iteration handles
                                            // the closing line.
                                            i = endOfFilletingIndex - 1;
                                            if (f != null)
                                                lcstr.Add(f);
                                            continue;
                                            }
                                        }
                                    }
                                }
                            // Fallback: an arc built from the previous element, with the
                            // components in between as references. Each reference that is not
                            // fully tangential to the arc's start triggers the correction notice.
                            f = new ComplexComponentConstructorBucket(typeof(ArcFromElementRule));
                            for (int index = lastCcBucket.LastReferenceIndex + 1; index < i; index++)
                                {
                                if (!elementsFullyTangential(cplxComponents[index], cplxComponents[i]))
                                    NotificationManager.OutputStatusMessage(StringLocalizer.Instance.GetLocalizedString("CorrectionOfTangentHasBeenDoneForFilletCreation"));
                                f.AddReferenceIndex(index);
                                }
                            f.AddAsMainReferenceIndex(i);
                            lcstr.Add(f);
                            }  // end check for arcs and fixed lines
                        }  // end set up for advancing to end of some sort of fixed element grouping, arcs mostly
                    }
                }
            return lcstr;
            }

        /// <summary>
        /// Groups profile components into constructor buckets. A curve or line after a break, or at
        /// the start, stands alone. A curve directly followed by a tangent line after a line bucket
        /// becomes a curve-between-elements bucket. Other curves and lines are built from the
        /// previous element.
        /// </summary>
        private List<ProfileComplexComponentConstructorBucket> GetProfileContructorList(LinearElement[] cplxComponents)
            {
            List<ProfileComplexComponentConstructorBucket> lcstr = new List<ProfileComplexComponentConstructorBucket>();
            for (int i = 0; i < cplxComponents.Length; i++)
                {
                LinearElement element = cplxComponents[i];
                Bentley.RalmeNo.LinearGeometry.ProfileCircularArc pCArc = element as Bentley.RalmeNo.LinearGeometry.ProfileCircularArc;
                Bentley.RalmeNo.LinearGeometry.ProfileParabola pParabora = element as Bentley.RalmeNo.LinearGeometry.ProfileParabola;
                Bentley.RalmeNo.LinearGeometry.ProfileLine pLine = element as Bentley.RalmeNo.LinearGeometry.ProfileLine;
                // The first component opens a curve or line bucket; any other type gets none.
                if (i == 0)
                    {
                    ProfileComplexComponentConstructorBucket pcstr = null;
                    if ((pCArc != null) || (pParabora != null))
                        pcstr = new ProfileComplexComponentConstructorBucket(typeof(ProfileCurve2ThroughPointsRule));
                    else if (pLine != null)
                        pcstr = new ProfileComplexComponentConstructorBucket(typeof(ProfileLineSegmentRule));
                    if (pcstr != null)
                        {
                        pcstr.AddAsMainReferenceIndex(i);
                        lcstr.Add(pcstr);
                        }
                    continue;
                    }
                LinearElement previousElement = cplxComponents[i - 1];
                // Tangency uses XY tangent angles, and connection uses the profile point
                // tolerance. If either fails, a curve or line starts a stand-alone bucket.
                bool tangent = elementsTangential(previousElement, element);
                bool connected = elementsConnected(previousElement, element, s_profilePointToPointTolerance);
                if (!tangent || !connected)
                    {
                    ProfileComplexComponentConstructorBucket pcstr = null;
                    if ((pCArc != null) || (pParabora != null))
                        pcstr = new ProfileComplexComponentConstructorBucket(typeof(ProfileCurve2ThroughPointsRule));
                    else if (pLine != null)
                        pcstr = new ProfileComplexComponentConstructorBucket(typeof(ProfileLineSegmentRule));
                    if (pcstr != null)
                        {
                        pcstr.AddAsMainReferenceIndex(i);
                        lcstr.Add(pcstr);
                        continue;
                        }
                    }
                ProfileComplexComponentConstructorBucket plastCcBucket = lcstr.Last();
                if (pLine != null)
                    {
                    ProfileComplexComponentConstructorBucket pcstr = null;
                    // A line after a transition or line bucket becomes a segment. Otherwise it is
                    // built from the previous element, with the components in between as
                    // references.
                    if (plastCcBucket.IsTransition)
                        {
                        pcstr = new ProfileComplexComponentConstructorBucket(typeof(ProfileLineSegmentRule));
                        pcstr.AddAsMainReferenceIndex(i);
                        }
                    else
                        {
                        if (plastCcBucket.IsLine)
                            pcstr = new ProfileComplexComponentConstructorBucket(typeof(ProfileLineSegmentRule));
                        else
                            {
                            pcstr = new ProfileComplexComponentConstructorBucket(typeof(ProfileLineFromElementRule));
                            for (int index = plastCcBucket.LastReferenceIndex + 1; index < i; index++)
                                pcstr.AddReferenceIndex(index);
                            }
                        pcstr.AddAsMainReferenceIndex(i);
                        }
                    if (pcstr != null)
                        lcstr.Add(pcstr);
                    }
                else if ((pCArc != null) || (pParabora != null))
                    {
                    ProfileComplexComponentConstructorBucket pcstr = null;
                    if (plastCcBucket.IsLine)
                        {
                        // Looks for a line right after the curve. The scan starts at the curve
                        // itself, goes one component further, and never reaches the last
                        // component. Example: line, parabola, line, line finds the line at index 2
                        // and makes a between-elements bucket over the parabola.
                        int endOfFilletingIndex = -1;
                        for (int index = plastCcBucket.LastReferenceIndex + 1; index < cplxComponents.Length - 1; index++)
                            {
                            bool pTangent = elementsTangential(cplxComponents[index - 1], cplxComponents[index]);
                            bool pConnected = elementsConnected(cplxComponents[index - 1], cplxComponents[index]);
                            if (!pTangent || !pConnected)
                                break;
                            if (cplxComponents[index] is Bentley.RalmeNo.LinearGeometry.ProfileLine)
                                {
                                endOfFilletingIndex = index;
                                break;
                                }
                            if ((index - plastCcBucket.LastReferenceIndex) > 1)
                                break;
                            }
                        if (endOfFilletingIndex != -1)
                            {
                            int spaceBetween = endOfFilletingIndex - (plastCcBucket.LastReferenceIndex + 1);
                            int mainIndex = i;
                            // Picks the lowest-index curve in the range it scans, defaulting to
                            // the current curve. With one curve before the closing line the range
                            // is empty, so the current curve is main.
                            for (int pIndex = spaceBetween == 3 ? endOfFilletingIndex - 1 : endOfFilletingIndex - 2; pIndex > plastCcBucket.LastReferenceIndex; --pIndex)
                                {
                                if (cplxComponents[pIndex] is Bentley.RalmeNo.LinearGeometry.ProfileCircularArc || cplxComponents[pIndex] is Bentley.RalmeNo.LinearGeometry.ProfileParabola)
                                    {
                                    mainIndex = pIndex;
                                    }
                                }
                            pcstr = new ProfileComplexComponentConstructorBucket(typeof(ProfileCurveBetweenElementsRule));
                            for (int pIndex = plastCcBucket.LastReferenceIndex + 1; pIndex < endOfFilletingIndex; pIndex++)
                                {
                                if (pIndex == mainIndex)
                                    {
                                    pcstr.AddAsMainReferenceIndex(pIndex);
                                    }
                                else
                                    pcstr.AddReferenceIndex(pIndex);
                                }
                            // Jumps so that the next iteration handles the closing line.
                            i = endOfFilletingIndex - 1;
                            if (pcstr != null)
                                lcstr.Add(pcstr);
                            continue;
                            }
                        }
                    // Otherwise the curve is built from the previous element, with the components
                    // in between as references.
                    pcstr = new ProfileComplexComponentConstructorBucket(typeof(ProfileCurveFromElementRule));
                    for (int pIndex = plastCcBucket.LastReferenceIndex + 1; pIndex < i; pIndex++)
                        {
                        if (!elementsFullyTangential(cplxComponents[pIndex], cplxComponents[i]))
                            NotificationManager.OutputStatusMessage(StringLocalizer.Instance.GetLocalizedString("CorrectionOfTangentHasBeenDoneForFilletCreation"));
                        pcstr.AddReferenceIndex(pIndex);
                        }
                    pcstr.AddAsMainReferenceIndex(i);
                    lcstr.Add(pcstr);
                    }
                }
            return lcstr;
            }

        /// <summary>
        /// Creates entities for fixed buckets that have none yet. A ruled bucket gets a line or arc
        /// rule for its referenced components. Any other fixed bucket gets a plain entity from the
        /// factory, persisted at once.
        /// </summary>
        private void ProcessFixEntityForPlan(PlanCreationContext context, List<ComplexComponentConstructorBucket> lcstr, LinearElement[] cplxComponents)
            {
            foreach (ComplexComponentConstructorBucket element in lcstr)
                {
                if (element.IsFix && element.TargetEntity == null)
                    {
                    if (element.IsRuled)
                        {
                        int indexBucket = lcstr.IndexOf(element) - 1;
                        foreach (int index in element.GetReferenceIndex())
                            {
                            SnapPointInfo info = null;
                            // A component is snapped to the previous bucket's entity end only
                            // under three conditions: it is not the complex's first component, the
                            // previous bucket is fixed, and this bucket was not opened by a break.
                            if (index > 0 && indexBucket != -1 && lcstr[indexBucket].IsFix && element.IsConnected)
                                {
                                LinearEntity2d backLine = lcstr[indexBucket].TargetEntity;
                                info = new SnapPointInfo(backLine.Geometry.EndPoint.Coordinates, backLine, context.PlanSpace);
                                }
                            LinearElement kElement = cplxComponents[index];
                            if (element.RuleType == typeof(LineSegmentRule))
                                {
                                BaseLinElemHorizontalRule civilRule = this.PersistLineRule(context, kElement.StartPoint.Coordinates, kElement.EndPoint.Coordinates, info, null, null, null);
                                element.TargetEntity = civilRule.TargetLinearEntity;
                                }
                            else if (element.RuleType == typeof(CircularArcRule))
                                {
                                BaseLinElemHorizontalRule civilRule = this.PersistCircularArcRule(context, kElement as CircularArc, info, null, null, null);
                                element.TargetEntity = civilRule.TargetLinearEntity;
                                }
                            }
                        }
                    else
                        {
                        foreach (int index in element.GetReferenceIndex())
                            {
                            element.TargetEntity = context.LinearEntity2dFactory.CreateLinearEntity2d(cplxComponents[index]);
                            context.ObjectSpace.PersistChanges(element.TargetEntity);
                            }
                        }
                    }
                }
            }

        /// <summary>
        /// Replaces runs of fixed line buckets by one bucket carrying a new line-string entity,
        /// with no rule type, which the later passes skip. Example: lines (0,0)–(10,0) and
        /// (10,0)–(10,5) become one line string through three vertices.
        /// </summary>
        private List<ComplexComponentConstructorBucket> MergeLinesToLineString(ILinearEntity2dFactory iEntityFactory, List<ComplexComponentConstructorBucket> lcstr, LinearElement[] cplxComponents)
            {
            List<ComplexComponentConstructorBucket> outCcstr = new List<ComplexComponentConstructorBucket>(lcstr.Count);
            List<ComplexComponentConstructorBucket> previousLineStrings = new List<ComplexComponentConstructorBucket>();
            foreach (ComplexComponentConstructorBucket bucket in lcstr)
                {
                // Neighbours are read at positions MainReferenceIndex ± 1 of the bucket list.
                // While each bucket holds one component, in order, these are the adjacent buckets.
                ComplexComponentConstructorBucket previousBucket = lcstr.First() != bucket ? lcstr[bucket.MainReferenceIndex - 1] : null;
                ComplexComponentConstructorBucket nextBucket = lcstr.Last() != bucket ? lcstr[bucket.MainReferenceIndex + 1] : null;

                // A bucket extends the pending run when it is a fixed line, not preceded by a
                // fillet and followed by a fixed bucket. It also ends the run when both neighbours
                // exist and the previous neighbour's main component does not end where the next
                // one's starts.
                bool condition = !(bucket.IsLine && bucket.IsFix && (previousBucket == null || !previousBucket.IsFillet) && (nextBucket == null || nextBucket.IsFix))
                    || (previousBucket != null && nextBucket != null && !elementsConnected(cplxComponents[previousBucket.MainReferenceIndex], cplxComponents[nextBucket.MainReferenceIndex])); // if the elements are not connected then break
                if (condition || nextBucket == null)
                    {
                    bool addContinuedLine = false;
                    // At the last bucket, a line joins the pending run so the run's final segment
                    // is included.
                    if (bucket.IsLine && nextBucket == null && previousLineStrings.Count > 0)
                        {
                        previousLineStrings.Add(bucket);
                        addContinuedLine = true;
                        }

                    if (previousLineStrings.Count > 1)
                        {
                        List<G3DPoint_P3d> vertexCollection = new List<G3DPoint_P3d>(previousLineStrings.Count + 1);
                        // Vertices are the first run member's start followed by each member's end.
                        vertexCollection.Add(cplxComponents[previousLineStrings.First().MainReferenceIndex].StartPoint.Coordinates);
                        foreach (ComplexComponentConstructorBucket element in previousLineStrings)
                            {
                            vertexCollection.Add(cplxComponents[element.MainReferenceIndex].EndPoint.Coordinates);
                            }
                        LineString lineString = new LineString(vertexCollection.ToArray());
                        ComplexComponentConstructorBucket newBucket = new ComplexComponentConstructorBucket(null);
                        newBucket.TargetEntity = iEntityFactory.CreateLinearEntity2d(lineString);
                        outCcstr.Add(newBucket);
                        }
                    else if (previousLineStrings.Count == 1)
                        {
                        outCcstr.Add(previousLineStrings.First());
                        }
                    previousLineStrings.Clear();
                    if (!addContinuedLine)
                        {
                        // there is element in the middle of the complex is the line that cannot be merged with the prevous, add it and return back
                        outCcstr.Add(bucket);
                        }
                    }
                else
                    {
                    previousLineStrings.Add(bucket);
                    }
                }
            return outCcstr;
            }

        /// <summary>
        /// Profile counterpart of the plan merge. The run is ended by a preceding transition bucket
        /// rather than a fillet, there is no neighbour connection test, and the merged entity is
        /// persisted at once. Example: three fixed line buckets become one four-vertex profile line
        /// string.
        /// </summary>
        private List<ProfileComplexComponentConstructorBucket> MergeProfileLinesToProfileLineString(ProfileCreationContext context, List<ProfileComplexComponentConstructorBucket> lcstr, LinearElement[] cplxComponents)
            {
            List<ProfileComplexComponentConstructorBucket> outCcstr = new List<ProfileComplexComponentConstructorBucket>(lcstr.Count);
            List<ProfileComplexComponentConstructorBucket> previousLineStrings = new List<ProfileComplexComponentConstructorBucket>();
            foreach (ProfileComplexComponentConstructorBucket bucket in lcstr)
                {
                ProfileComplexComponentConstructorBucket previousBucket = lcstr.First() != bucket ? lcstr[bucket.MainReferenceIndex - 1] : null;
                ProfileComplexComponentConstructorBucket nextBucket = lcstr.Last() != bucket ? lcstr[bucket.MainReferenceIndex + 1] : null;

                bool condition = !(bucket.IsLine && bucket.IsFix && (previousBucket == null || !previousBucket.IsTransition) && (nextBucket == null || nextBucket.IsFix));
                if (condition || nextBucket == null)
                    {
                    bool addContinuedLine = false;
                    if (bucket.IsLine && nextBucket == null && previousLineStrings.Count > 0)
                        {
                        previousLineStrings.Add(bucket);
                        addContinuedLine = true;
                        }

                    if (previousLineStrings.Count > 1)
                        {
                        List<G3DPoint_P3d> vertexCollection = new List<G3DPoint_P3d>(previousLineStrings.Count + 1);
                        vertexCollection.Add(cplxComponents[previousLineStrings.First().MainReferenceIndex].StartPoint.Coordinates);
                        foreach (ProfileComplexComponentConstructorBucket element in previousLineStrings)
                            {
                            vertexCollection.Add(cplxComponents[element.MainReferenceIndex].EndPoint.Coordinates);
                            }
                        Bentley.RalmeNo.LinearGeometry.ProfileLineString profileLineString = new Bentley.RalmeNo.LinearGeometry.ProfileLineString(vertexCollection.ToArray());
                        ProfileComplexComponentConstructorBucket newBucket = new ProfileComplexComponentConstructorBucket(null);
                        newBucket.TargetEntity = context.ProfileEntityFactory.CreateProfileEntity(profileLineString);
                        context.ObjectSpace.PersistChanges(newBucket.TargetEntity);
                        outCcstr.Add(newBucket);
                        }
                    else if (previousLineStrings.Count == 1)
                        {
                        outCcstr.Add(previousLineStrings.First());
                        }
                    previousLineStrings.Clear();
                    if (!addContinuedLine)
                        {
                        // there is element in the middle of the complex is the line that cannot be merged with the prevous, add it and return back
                        outCcstr.Add(bucket);
                        }
                    }
                else
                    {
                    previousLineStrings.Add(bucket);
                    }
                }
            return outCcstr;
            }

        /// <summary>
        /// Creates line-segment or two-through-points curve rules for fixed buckets with no entity.
        /// Each component after the first is snapped to the entity end of the previous bucket when
        /// that bucket is fixed.
        /// </summary>
        private void ProcessFixEntityForProfile(ProfileCreationContext context, List<ProfileComplexComponentConstructorBucket> lcstr, LinearElement[] cplxComponents)
            {
            foreach (ProfileComplexComponentConstructorBucket element in lcstr)
                {
                if (element.IsFix && element.TargetEntity == null)
                    {
                    int indexBucket = lcstr.IndexOf(element) - 1;
                    foreach (int index in element.GetReferenceIndex())
                        {
                        SnapPointInfo info = null;
                        if (index > 0 && indexBucket != -1 && lcstr[indexBucket].IsFix)
                            {
                            LinearEntity2d backLine = lcstr[indexBucket].TargetEntity;
                            info = new SnapPointInfo(backLine.Geometry.EndPoint.Coordinates, backLine, context.SectionSpace);
                            }
                        LinearElement kElement = cplxComponents[index];
                        if (element.RuleType == typeof(ProfileLineSegmentRule))
                            {
                            BaseProfileEntityRule civilRule = this.PersistProfileLineRule(context, kElement.StartPoint.Coordinates, kElement.EndPoint.Coordinates, info, null, null);
                            element.TargetEntity = civilRule.TargetProfileEntity;
                            }
                        else if (element.RuleType == typeof(ProfileCurve2ThroughPointsRule))
                            {
                            BaseProfileEntityRule civilRule = this.PersistProfileCurveRule(context, kElement as ProfileElement, info, null, null);
                            element.TargetEntity = civilRule.TargetProfileEntity;
                            }
                        }
                    }
                }
            }

        /// <summary>
        /// Creates entities for free buckets in list order, relying on the entities of neighbouring
        /// buckets. Spirals go through GetSpiralRuleFromElement, with a plain entity as fallback.
        /// Lines and arcs are built from the previous entity, and fillets between the previous and
        /// next entities.
        /// </summary>
        private void ProcessFreeEntityForPlan(PlanCreationContext context, List<ComplexComponentConstructorBucket> lcstr, LinearElement[] cplxComponents)
            {
            foreach (ComplexComponentConstructorBucket element in lcstr)
                {
                if (!element.IsFix && element.TargetEntity == null)
                    {
                    LinearElement piecElement = cplxComponents[element.MainReferenceIndex];
                    if (element.RuleType == typeof(SpiralFromElementRule))
                        {
                        // spirals try to connect to back if it calculates otherwise connect to ahead
                        // this is here to stop proceesing the same element
                        int referenceIndex = lcstr.IndexOf(element);
                        LinearEntity2d calcUpon = referenceIndex == 0 ? lcstr[referenceIndex + 1].TargetEntity : lcstr[referenceIndex - 1].TargetEntity;
                        // A spiral that is the complex's first component is built backwards,
                        // ending at its start point, and marked Reverse. Any other spiral is built
                        // forward to its end point.
                        if (element.LastReferenceIndex == 0)
                            {
                            SpiralFromElementRule civilRule = this.GetSpiralRuleFromElement(context, calcUpon, piecElement.StartPoint.Coordinates, piecElement as Bentley.RalmeNo.LinearGeometry.Spiral, false);
                            if (civilRule != null)
                                {
                                context.ObjectSpace.PersistChanges(civilRule);
                                element.TargetEntity = civilRule.TargetLinearEntity;
                                }
                            else
                                {
                                // When the radii do not match, the spiral is kept as an unruled
                                // entity from the factory.
                                element.TargetEntity = context.LinearEntity2dFactory.CreateLinearEntity2d(piecElement);
                                context.ObjectSpace.PersistChanges(element.TargetEntity);
                                }
                            element.SetTargetDirection(ComplexRuleEntry.DirectionEnum.Reverse);
                            }
                        else
                            {
                            SpiralFromElementRule civilRule = this.GetSpiralRuleFromElement(context, calcUpon, piecElement.EndPoint.Coordinates, piecElement as Bentley.RalmeNo.LinearGeometry.Spiral, true);
                            if (civilRule != null)
                                {
                                context.ObjectSpace.PersistChanges(civilRule);
                                element.TargetEntity = civilRule.TargetLinearEntity;
                                }
                            else
                                {
                                element.TargetEntity = context.LinearEntity2dFactory.CreateLinearEntity2d(piecElement);
                                context.ObjectSpace.PersistChanges(element.TargetEntity);
                                }
                            }
                        continue;
                        }
                    BaseLinElemHorizontalRule civilRuleTemp = null;
                    // References before the main index form the back transition and those after it
                    // the ahead transition. More than two on one side give a default definition.
                    List<LinearElement> cstrBack = new List<LinearElement>();
                    foreach (int index in element.GetReferenceIndex())
                        {
                        if (index >= element.MainReferenceIndex)
                            break;
                        cstrBack.Add(cplxComponents[index]);
                        }
                    TransitionDefinition backTrans = GetTransitionDefinitionFromElement(cstrBack.ToArray(), false);
                    List<LinearElement> cstrAhead = new List<LinearElement>();
                    foreach (int index in element.GetReferenceIndex())
                        {
                        if (index <= element.MainReferenceIndex)
                            continue;
                        cstrAhead.Add(cplxComponents[index]);
                        }
                    TransitionDefinition aheadTrans = GetTransitionDefinitionFromElement(cstrAhead.ToArray(), true);
                    int indexBack = lcstr.IndexOf(element) - 1;
                    int indexAhead = lcstr.IndexOf(element) + 1;
                    // Line and arc from element need only the previous bucket's entity. Anything
                    // else is treated as a fillet between the previous and next entities.
                    if (element.RuleType == typeof(LineFromElementRule))
                        {
                        civilRuleTemp = this.PersistLineRule(context, piecElement.StartPoint.Coordinates, piecElement.EndPoint.Coordinates, null, lcstr[indexBack].TargetEntity, backTrans, null);
                        }
                    else if (element.RuleType == typeof(ArcFromElementRule))
                        {
                        civilRuleTemp = this.PersistCircularArcRule(context, piecElement as Bentley.RalmeNo.LinearGeometry.CircularArc, null, lcstr[indexBack].TargetEntity, backTrans, null);
                        }
                    else
                        {
                        civilRuleTemp = this.PersistFilletRule(context, piecElement as Bentley.RalmeNo.LinearGeometry.CircularArc, lcstr[indexBack].TargetEntity, lcstr[indexAhead].TargetEntity, backTrans, aheadTrans, null);
                        }
                    if (civilRuleTemp != null)
                        element.TargetEntity = civilRuleTemp.TargetLinearEntity;
                    }
                }
            }

        /// <summary>
        /// Profile counterpart of the free pass. Lines and curves are built from the previous
        /// bucket's entity, and anything else as a curve between the previous and next entities.
        /// </summary>
        private void ProcessFreeEntityForProfile(ProfileCreationContext context, List<ProfileComplexComponentConstructorBucket> lcstr, LinearElement[] cplxComponents)
            {
            foreach (ProfileComplexComponentConstructorBucket element in lcstr)
                {
                if (!element.IsFix && element.TargetEntity == null)
                    {
                    LinearElement piecElement = cplxComponents[element.MainReferenceIndex];
                    int indexBctr = lcstr.IndexOf(element) - 1;
                    int indexActr = lcstr.IndexOf(element) + 1;
                    BaseProfileEntityRule civilRule;

                    if (element.RuleType == typeof(ProfileLineFromElementRule))
                        {
                        civilRule = this.PersistProfileLineRule(context, piecElement.StartPoint.Coordinates, piecElement.EndPoint.Coordinates, null, lcstr[indexBctr].TargetEntity, null);
                        }
                    else if (element.RuleType == typeof(ProfileCurveFromElementRule))
                        {
                        civilRule = this.PersistProfileCurveRule(context, piecElement as ProfileElement, null, lcstr[indexBctr].TargetEntity, null);
                        }
                    else
                        {
                        civilRule = this.PersistFilletRuleForProfile(context, piecElement as ProfileElement, lcstr[indexBctr].TargetEntity, lcstr[indexActr].TargetEntity, null);
                        }
                    if (civilRule != null)
                        element.TargetEntity = civilRule.TargetProfileEntity;
                    }
                }
            }

        #endregion

        #region Create PI elements

        /// <summary>
        /// Projects the arc centre with Line.ProjectPointOnPerpendicular on the line from the given
        /// start to end. PersistFilletRule uses the result to pick the fillet's sector.
        /// </summary>
        private G3DPoint_P3d DetermineFilletSectorPoint(G3DPoint_P3d filletStartPoint, G3DPoint_P3d filletEndoint, Bentley.RalmeNo.LinearGeometry.CircularArc circle)
            {
            var line = new Bentley.RalmeNo.LinearGeometry.Line(filletStartPoint, filletEndoint);
            var projected = line.ProjectPointOnPerpendicular(circle.CenterPoint);
            return projected.Coordinates;
            }

        /// <summary>
        /// Builds a fillet between the back and ahead entities that reproduces circArc and persists
        /// it. It then persists the extend-or-trim rules the fillet creates for both neighbours.
        /// </summary>
        private BaseLinElemHorizontalRule PersistFilletRule(PlanCreationContext context, Bentley.RalmeNo.LinearGeometry.CircularArc circArc, LinearEntity2d backElement, LinearEntity2d aheadElement, TransitionDefinition backTransition, TransitionDefinition aheadTransition, LinearEntity2d linearEntity2d)
            {
            // in one simple case the radius can cause a situaion where this turns around, adding a verbose method to make it turn around against user chosen bound
            // we are still leaving no turn around, however, in this case because of the effect on length change.
            FilletRule filletRule = null;
            OptionEntry<FilletMethod> method = new OptionEntry<FilletMethod>(FilletMethod.Curve);
            TaperDefinition startTaper = new TaperDefinition();
            OffsetEntry startOffset = OffsetEntry.CreateForUI(0);
            OffsetEntry endOffset = OffsetEntry.CreateForUI(0);
            TaperDefinition endTaper = new TaperDefinition();
            // If the ahead direction falls outside the π sweep from the back direction on the
            // arc's turning side, the fillet is built as a loop.
            if (DirectionDifferenceGreaterThanPI(backElement.BaseGeometry, aheadElement.BaseGeometry, System.Math.Sign(circArc.SweepAngle)))
                method = new OptionEntry<FilletMethod>(FilletMethod.Loop);
            // The constructor receives both neighbours and the arc radius. With the near point and
            // the transition links set, it reports which sector the near point lies in.
            Bentley.RalmeNo.LinearGeometry.ComplexConstructions.TLCLTFromAnyToAnyConstructor tlcltConstructor = new Bentley.RalmeNo.LinearGeometry.ComplexConstructions.TLCLTFromAnyToAnyConstructor(backElement.BaseGeometry, aheadElement.BaseGeometry, true)
            {
                Radius = circArc.Radius
            };

            var midPoint = DetermineFilletSectorPoint(backElement.BaseGeometry.EndPoint.Coordinates, aheadElement.BaseGeometry.StartPoint.Coordinates, circArc);
            tlcltConstructor.NearPoint = midPoint;

            tlcltConstructor.BackTransitionLink = backTransition.TransitionLink;
            tlcltConstructor.AheadTransitionLink = aheadTransition.TransitionLink;
            OptionEntry<Bentley.RalmeNo.LinearGeometry.ComplexConstructions.TransitionSector> sector = new OptionEntry<Bentley.RalmeNo.LinearGeometry.ComplexConstructions.TransitionSector>(tlcltConstructor.GetNearPointSector(method.Value == FilletMethod.Loop, midPoint));
            OptionEntry<TransitionExtendOrTrimElementOption> extendOrTrim = new OptionEntry<TransitionExtendOrTrimElementOption>(TransitionExtendOrTrimElementOption.Both);
            LinearEntity2d linearEntity = m_useFactory ? null : context.LinearEntity2dFactory.CreateLinearEntity2d(circArc);

            // Parallel neighbours get a fillet defined through the arc's mid-length point;
            // otherwise the radius and centre define it.
            if (Bentley.RalmeNo.LinearGeometry.ComplexConstructions.Helpers.CheckForParallelElements(backElement.Geometry, aheadElement.Geometry, Helpers.DefaultPointToPointTolerance))
                {
                G3DPoint_P3d point = circArc.GetPointAtDistanceOffset(circArc.Length * 0.5).Coordinates;
                PointEntry coordinatesPointEntry = CreateInTwoDSpace(context.PlanSpace, point);

                filletRule = m_useFactory ? new FilletRule(context.CivilModel, method, coordinatesPointEntry, backElement, startOffset, startTaper, backTransition, aheadElement, endOffset, endTaper, aheadTransition, sector, extendOrTrim, context.LinearEntity2dFactory, context.GetConstrainedPointEntity2dFactory()) :
                                          new FilletRule(context.CivilModel, method, coordinatesPointEntry, backElement, startOffset, startTaper, backTransition, aheadElement, endOffset, endTaper, aheadTransition, sector, extendOrTrim, linearEntity, context.GetConstrainedPointEntity2dFactory());
                }
            else
                {
                RadiusEntry radiusEntry = RadiusEntry.CreateForUI(circArc.Radius);

                // circlular arc and back and ahead all match properly so this call is great
                filletRule = m_useFactory ? new FilletRule(context.CivilModel, method, radiusEntry, circArc.CenterPoint, backElement, startOffset, startTaper, backTransition, aheadElement, endOffset,
                                            endTaper, aheadTransition, sector, extendOrTrim, context.LinearEntity2dFactory, context.GetConstrainedPointEntity2dFactory()) :
                                          new FilletRule(context.CivilModel, method, radiusEntry, circArc.CenterPoint, backElement, startOffset, startTaper, backTransition, aheadElement, endOffset,
                                            endTaper, aheadTransition, sector, extendOrTrim, linearEntity, context.GetConstrainedPointEntity2dFactory());
                }

            // The fillet is persisted before its extend-or-trim rules are requested.
            context.ObjectSpace.PersistChanges(filletRule);

            var backEtePoints = filletRule.SetBackElementExtendOrTrimRule();
            context.ObjectSpace.PersistChanges(backEtePoints);
            var aheadEtePoints = filletRule.SetAheadElementExtendOrTrimRule();
            context.ObjectSpace.PersistChanges(aheadEtePoints);
            return filletRule;
            }

        /// <summary>
        /// Tries a curve between the two profile neighbours using the source curve's parameter. If
        /// the result does not match the source, it falls back to a standalone two-through-points
        /// curve on linearEntity2d.
        /// </summary>
        private BaseProfileEntityRule PersistFilletRuleForProfile(ProfileCreationContext context, ProfileElement curve, ProfileEntity backElement, ProfileEntity aheadElement, LinearEntity2d linearEntity2d)
            {
            Bentley.RalmeNo.LinearGeometry.ProfileParabola parabola = curve as Bentley.RalmeNo.LinearGeometry.ProfileParabola;
            Bentley.RalmeNo.LinearGeometry.ProfileCircularArc arc = curve as Bentley.RalmeNo.LinearGeometry.ProfileCircularArc;
            Bentley.RalmeNo.LinearGeometry.ProfileElement curveCopy = parabola;
            if (arc != null)
                curveCopy = arc;
            // A coefficient of 0.0005 gives 1000 and selects Sag; −0.0005 gives −1000 and selects
            // Crest. For an arc the value is the reciprocal of its mid-length curvature.
            double k = parabola != null ? (1.0 / (2.0 * parabola.Coefficient)) : (1.0 / arc.GetPointAtDistanceOffset(arc.Length * 0.5).Curvature);
            VerticalCurveParameterEntry kValue = VerticalCurveParameterEntry.CreateForUI(k);

            OptionEntry<ProfileCurveBetweenElementsRule.CrestSagSelection> crestSag;
            if (k > 0)
                crestSag = new OptionEntry<ProfileCurveBetweenElementsRule.CrestSagSelection>(ProfileCurveBetweenElementsRule.CrestSagSelection.Sag);
            else
                crestSag = new OptionEntry<ProfileCurveBetweenElementsRule.CrestSagSelection>(ProfileCurveBetweenElementsRule.CrestSagSelection.Crest);
            OptionEntry<TransitionExtendOrTrimElementOption> extendOrTrim = new OptionEntry<TransitionExtendOrTrimElementOption>(TransitionExtendOrTrimElementOption.Both);
            OptionEntry<ProfileCurveBetweenElementsRule.VerticalCurveTypeSelection> type = new OptionEntry<ProfileCurveBetweenElementsRule.VerticalCurveTypeSelection>(parabola != null ? ProfileCurveBetweenElementsRule.VerticalCurveTypeSelection.Parabola : ProfileCurveBetweenElementsRule.VerticalCurveTypeSelection.Circular);
            ProfileCurveBetweenElementsRule firstProfileBetweenCurve = new ProfileCurveBetweenElementsRule(context.CivilModel, backElement, DeltaZEntry.CreateForUI(0), aheadElement, DeltaZEntry.CreateForUI(0), null, null, kValue, crestSag, type, extendOrTrim, context.ProfileEntityFactory, context.GetConstrainedPointEntity2dFactory());
            Bentley.RalmeNo.LinearGeometry.ProfileElement calCurve = firstProfileBetweenCurve.TargetLinearEntity.BaseGeometry as Bentley.RalmeNo.LinearGeometry.ProfileElement;
            // Only a matching result is persisted, together with its extend-or-trim rules.
            if (DoElementsMatch(curveCopy, calCurve))
                {
                context.ObjectSpace.PersistChanges(firstProfileBetweenCurve);
                var backEtePoints = firstProfileBetweenCurve.SetBackElementExtendOrTrimRule();
                context.ObjectSpace.PersistChanges(backEtePoints);
                var aheadEtePoints = firstProfileBetweenCurve.SetAheadElementExtendOrTrimRule();
                context.ObjectSpace.PersistChanges(aheadEtePoints);
                return firstProfileBetweenCurve;
                }
            return this.PersistProfileCurveRule(context, curve, null, null, linearEntity2d);
            }

        #endregion
        }


    }
