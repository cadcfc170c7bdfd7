/*
 * Builds a profile (distance along against elevation) for a reference plan element by projecting
 * the points of a 3d linear entity onto it and raising each projected elevation by a slope, a
 * vertical offset or deltaZ. Each constructor registers reference entities and entries under
 * numeric tags and calls CreateGeometry last, so everything the geometry reads must already be in
 * place. ConstructTarget chooses one of three paths: a flat line from a centroid for custom point
 * selection, a single constant slope over a straight projection, or a segment-by-segment routine.
 * That routine evaluates complex and variable slopes through CalculateElevationMethod1 or
 * CalculateElevationMethod2, then joins the segment profiles into one ProfileComplex. A held
 * VariableSlopeDefinitionEntity overrides the rule's own start and end entries and style through
 * its first range, and it is linked back to this rule.
 */
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;
using System;
using System.Collections;
using System.Collections.Generic;
using static Bentley.RalmeNo.GeometryModel.GeometricEntityReferencingRule;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Rule creating a profile by projecting a 3d linear entity and applying a slope definition
    /// </summary>
    public class ProfileByProjectingLinEnt3dSlopeRule : BaseProfileByProjectingLineEnt3dRule
    {
        /// <summary>
        /// Keys for the entries this rule adds with AddEntry and reads with GetEntry. Numbering
        /// starts at 7, and the members after Slope take 8 to 12 implicitly. Inserting or
        /// reordering a member therefore changes the key of every later member, and with it the
        /// value each getter reads back.
        /// </summary>
        private enum EntryTag
        {
            Slope = 7,
            StartSlope,
            EndSlope,
            EndLength,
            StartVerticalOffset,
            EndVerticalOffset
        };

        /// <summary>
        /// Keys for the reference entities added with AddMandatoryReferenceEntity and read with
        /// GetReferenceEntity. Values run 3 to 6 implicitly from the first member. The getters
        /// below ask for LinearEntity2dInPlan under the 2d tags and LinearEntity3d under the 3d
        /// tags, so each tag must keep the matching entity type.
        /// </summary>
        private enum ReferenceTag
        {
            ReferenceLinearEntity2d = 3,
            ReferenceLinearEntity3d,
            ForSlopeLinearEntity2d,
            ForSlopeLinearEntity3d
        };

        //Entries
        OptionEntry<SlopeDefinitionMethod> m_slopeDefinitionMethod = new OptionEntry<SlopeDefinitionMethod>(SlopeDefinitionMethod.Crossfall);
        /// <summary>
        /// Style read by the complex and variable slope paths when no variable slope definition
        /// entity is held. It defaults to Constant. Among the constructors, only the plan-reference
        /// one with a separate for-slope entity and the two complex ones replace it; the setters
        /// below can also replace it.
        /// </summary>
        OptionEntry<ComplexSlopeStyle> m_slopeStyle = new OptionEntry<ComplexSlopeStyle>(ComplexSlopeStyle.Constant);
        /// <summary>
        /// Holds the VariableSlopeDefinitionEntity, if any, and stays empty until a variable slope
        /// constructor stores one. VariableSlopeDefinitionEntity reads it through the persistence
        /// property. Replacing the holder there changes what every slope getter and ConstructTarget
        /// see.
        /// </summary>
        IObjectHolder m_varSlopeDefinitionEntityHolder = new ObjectHolder();
        /// <summary>
        /// Backs IsSlopeDefinedForTarget. When true, the segment routine measures slope ratios
        /// along the kept target points and does not clip the target to the projection range. When
        /// false, it measures from the segment start over the requested distance range and clips
        /// the target.
        /// </summary>
        BoolEntry m_isSlopeDefinedForTargetElement = new BoolEntry(false);

        /// <summary>
        /// Protected constructor
        /// </summary>
        protected ProfileByProjectingLinEnt3dSlopeRule()
        {
        }

        /// <summary>
        /// creates instance
        /// </summary>
        /// <returns></returns>
        internal static ProfileByProjectingLinEnt3dSlopeRule Create()
        {
            // Gives internal code an instance through the protected constructor. That constructor
            // registers no references or entries and builds no geometry; only the field
            // initializers above apply, so references and entries have to be supplied afterwards.
            return new ProfileByProjectingLinEnt3dSlopeRule();
        }

        /// <summary>
        /// Public construcor taking linear entity in plan as reference entity
        /// </summary>
        /// <param name="civilModel"></param>
        /// <param name="referenceLinearEntity2dInPlan"></param>
        /// <param name="referenceLinearEntity2d"></param>
        /// <param name="slopeValue"></param>
        /// <param name="deltaz"></param>
        /// <param name="pointSelectionOnTarget"></param>
        /// <param name="profileAdjustment"></param>
        /// <param name="distanceDefinition"></param>
        /// <param name="factory"></param>
        public ProfileByProjectingLinEnt3dSlopeRule(CivilModel civilModel,
            LinearEntity2dInPlan referenceLinearEntity2dInPlan,
            LinearEntity2d referenceLinearEntity2d,
            SlopeEntry slopeValue,
            DeltaZEntry deltaz,
            OptionEntry<PointSelectionOption> pointSelectionOnTarget,
            OptionEntry<ProfileAdjustment> profileAdjustment,
            DistanceDefinition distanceDefinition,
            BaseProfileEntityFactory factory) :
        base(civilModel, referenceLinearEntity2d, pointSelectionOnTarget, profileAdjustment, deltaz, distanceDefinition)
        {
            // The plan entity goes under the 2d reference tag. The getters below prefer it over
            // any 3d reference and use its active 3d entity as the source to project.
            this.AddMandatoryReferenceEntity((uint)ReferenceTag.ReferenceLinearEntity2d, referenceLinearEntity2dInPlan);
            // A single slope entry, with no StartSlope entry and no variable entity, sends
            // ConstructTarget down the simple projection path. There each elevation gains Slope
            // times the plan distance between the paired points.
            this.AddEntry((uint)EntryTag.Slope, slopeValue);
            // Runs last so that the reference and slope entry registered above exist when geometry
            // is built. The base constructor has already taken the reference 2d entity, deltaZ,
            // point selection, profile adjustment and distance definition.
            this.CreateGeometry(factory, false);
        }

        /// <summary>
        /// Public constructor taking 3d entity as reference entity
        /// </summary>
        /// <param name="civilModel"></param>
        /// <param name="referenceLinearEntity3d"></param>
        /// <param name="referenceLinearEntity2d"></param>
        /// <param name="slopeValue"></param>
        /// <param name="deltaz"></param>
        /// <param name="pointSelectionOnTarget"></param>
        /// <param name="profileAdjustment"></param>
        /// <param name="distanceDefinition"></param>
        /// <param name="factory"></param>
        public ProfileByProjectingLinEnt3dSlopeRule(CivilModel civilModel,
            LinearEntity3d referenceLinearEntity3d,
            LinearEntity2d referenceLinearEntity2d,
            SlopeEntry slopeValue,
            DeltaZEntry deltaz,
            OptionEntry<PointSelectionOption> pointSelectionOnTarget,
            OptionEntry<ProfileAdjustment> profileAdjustment,
            DistanceDefinition distanceDefinition,
            BaseProfileEntityFactory factory) :
        base(civilModel, referenceLinearEntity2d, pointSelectionOnTarget, profileAdjustment, deltaz, distanceDefinition)
        {
            // Same as the plan-entity constructor but registers the 3d entity directly.
            // ToProjectReferenceLinearEntity3dParentLinearEntity2dInPlan then resolves the plan
            // parent through the 3d entity's ParentActiveLinearEntity2dInPlan.
            this.AddMandatoryReferenceEntity((uint)ReferenceTag.ReferenceLinearEntity3d, referenceLinearEntity3d);
            this.AddEntry((uint)EntryTag.Slope, slopeValue);
            this.CreateGeometry(factory, false);
        }

        /// <summary>
        /// Public constructor for VariableSlope definition and linear entity in plan as referene entity
        /// </summary>
        /// <param name="civilModel"></param>
        /// <param name="referenceLinearEntity2dInPlan"></param>
        /// <param name="referenceLinearEntity2d"></param>
        /// <param name="slopeDefinitionMethod"></param>
        /// <param name="varSlope"></param>
        /// <param name="deltaz"></param>
        /// <param name="pointSelectionOnTarget"></param>
        /// <param name="profileAdjustment"></param>
        /// <param name="distanceDefinition"></param>
        /// <param name="factory"></param>
        public ProfileByProjectingLinEnt3dSlopeRule(CivilModel civilModel,
            LinearEntity2dInPlan referenceLinearEntity2dInPlan,
            LinearEntity2d referenceLinearEntity2d,
            OptionEntry<SlopeDefinitionMethod> slopeDefinitionMethod,
            VariableSlopeDefinitionEntity varSlope,
            DeltaZEntry deltaz,
            OptionEntry<PointSelectionOption> pointSelectionOnTarget,
            OptionEntry<ProfileAdjustment> profileAdjustment,
            DistanceDefinition distanceDefinition,
            BaseProfileEntityFactory factory) :
        base(civilModel, referenceLinearEntity2d, pointSelectionOnTarget, profileAdjustment, deltaz, distanceDefinition)
        {
            // Variable slope form: no Slope entry is added. The held VariableSlopeDefinitionEntity
            // makes ConstructTarget use the segment routine with Method1, which reads start and
            // end values range by range.
            this.AddMandatoryReferenceEntity((uint)ReferenceTag.ReferenceLinearEntity2d, referenceLinearEntity2dInPlan);
            m_slopeDefinitionMethod = slopeDefinitionMethod;
            // The link runs both ways: the rule holds the variable slope entity, and the entity's
            // ProfileEntityRuleHolder points back at this rule. Both must be set before
            // CreateGeometry, because the segment routine reads the entity through this rule.
            m_varSlopeDefinitionEntityHolder.ObjectReference = varSlope;
            varSlope.ProfileEntityRuleHolder.ObjectReference = this;
            // SetDistanceDefinition is called here even though the base constructor already
            // received the same definition. It comes before CreateGeometry so that the start and
            // end distance entries exist when the variable ranges are evaluated.
            this.SetDistanceDefinition(distanceDefinition);
            this.CreateGeometry(factory, false);
        }

        /// <summary>
        /// Public constructor with referene entities in plan both
        /// </summary>
        /// <param name="civilModel"></param>
        /// <param name="referenceLinearEntity2dInPlan"></param>
        /// <param name="forSlopeLinearEntity2dInPlan"></param>
        /// <param name="referenceLinearEntity2d"></param>
        /// <param name="slopeDefinitionMethod"></param>
        /// <param name="varSlope"></param>
        /// <param name="deltaz"></param>
        /// <param name="pointSelectionOnTarget"></param>
        /// <param name="profileAdjustment"></param>
        /// <param name="distanceDefinition"></param>
        /// <param name="factory"></param>
        public ProfileByProjectingLinEnt3dSlopeRule(CivilModel civilModel,
            LinearEntity2dInPlan referenceLinearEntity2dInPlan,
            LinearEntity2dInPlan forSlopeLinearEntity2dInPlan,
            LinearEntity2d referenceLinearEntity2d,
            OptionEntry<SlopeDefinitionMethod> slopeDefinitionMethod,
            VariableSlopeDefinitionEntity varSlope,
            DeltaZEntry deltaz,
            OptionEntry<PointSelectionOption> pointSelectionOnTarget,
            OptionEntry<ProfileAdjustment> profileAdjustment,
            DistanceDefinition distanceDefinition,
            BaseProfileEntityFactory factory) :
        base(civilModel, referenceLinearEntity2d, pointSelectionOnTarget, profileAdjustment, deltaz, distanceDefinition)
        {
            this.AddMandatoryReferenceEntity((uint)ReferenceTag.ReferenceLinearEntity2d, referenceLinearEntity2dInPlan);
            // The for-slope plan entity supplies the surface whose elevation defines the slope.
            // ForSlopeLinearEntity3d returns its active 3d entity, and the segment routine
            // intersects lines toward its plan geometry to find each slope origin.
            this.AddMandatoryReferenceEntity((uint)ReferenceTag.ForSlopeLinearEntity2d, forSlopeLinearEntity2dInPlan);
            m_slopeDefinitionMethod = slopeDefinitionMethod;
            m_varSlopeDefinitionEntityHolder.ObjectReference = varSlope;
            varSlope.ProfileEntityRuleHolder.ObjectReference = this;
            this.SetDistanceDefinition(distanceDefinition);
            // Extension style makes each slope the rise from the point on the for-slope entity to
            // the projected point, divided by their plan distance. While the variable entity is
            // held, the SlopeStyle getter reports that entity's first-range style, so this stored
            // value shows through SlopeStyleForPersist.
            m_slopeStyle.Value = ComplexSlopeStyle.Extension;
            this.CreateGeometry(factory, false);
        }

        /// <summary>
        /// Public constructor for linear entity 3d as reference with Variable slope
        /// </summary>
        /// <param name="civilModel"></param>
        /// <param name="referenceLinearEntity3d"></param>
        /// <param name="referenceLinearEntity2d"></param>
        /// <param name="slopeDefinitionMethod"></param>
        /// <param name="varSlope"></param>
        /// <param name="deltaz"></param>
        /// <param name="pointSelectionOnTarget"></param>
        /// <param name="profileAdjustment"></param>
        /// <param name="distanceDefinition"></param>
        /// <param name="factory"></param>
        public ProfileByProjectingLinEnt3dSlopeRule(CivilModel civilModel,
            LinearEntity3d referenceLinearEntity3d,
            LinearEntity2d referenceLinearEntity2d,
            OptionEntry<SlopeDefinitionMethod> slopeDefinitionMethod,
            VariableSlopeDefinitionEntity varSlope,
            DeltaZEntry deltaz,
            OptionEntry<PointSelectionOption> pointSelectionOnTarget,
            OptionEntry<ProfileAdjustment> profileAdjustment,
            DistanceDefinition distanceDefinition,
            BaseProfileEntityFactory factory) :
        base(civilModel, referenceLinearEntity2d, pointSelectionOnTarget, profileAdjustment, deltaz, distanceDefinition)
        {
            // 3d reference with a variable slope. It works like the plan variant, but the plan
            // parent comes from the 3d entity's ParentActiveLinearEntity2dInPlan.
            this.AddMandatoryReferenceEntity((uint)ReferenceTag.ReferenceLinearEntity3d, referenceLinearEntity3d);
            m_slopeDefinitionMethod = slopeDefinitionMethod;
            m_varSlopeDefinitionEntityHolder.ObjectReference = varSlope;
            varSlope.ProfileEntityRuleHolder.ObjectReference = this;
            this.SetDistanceDefinition(distanceDefinition);
            this.CreateGeometry(factory, false);
        }

        /// <summary>
        /// Public constructor with for slope 2d in plan
        /// </summary>
        /// <param name="civilModel"></param>
        /// <param name="referenceLinearEntity3d"></param>
        /// <param name="forSlopeLinearEntity2dInPlan"></param>
        /// <param name="referenceLinearEntity2d"></param>
        /// <param name="slopeDefinitionMethod"></param>
        /// <param name="varSlope"></param>
        /// <param name="deltaz"></param>
        /// <param name="pointSelectionOnTarget"></param>
        /// <param name="profileAdjustment"></param>
        /// <param name="distanceDefinition"></param>
        /// <param name="factory"></param>
        public ProfileByProjectingLinEnt3dSlopeRule(CivilModel civilModel,
            LinearEntity3d referenceLinearEntity3d,
            LinearEntity2dInPlan forSlopeLinearEntity2dInPlan,
            LinearEntity2d referenceLinearEntity2d,
            OptionEntry<SlopeDefinitionMethod> slopeDefinitionMethod,
            VariableSlopeDefinitionEntity varSlope,
            DeltaZEntry deltaz,
            OptionEntry<PointSelectionOption> pointSelectionOnTarget,
            OptionEntry<ProfileAdjustment> profileAdjustment,
            DistanceDefinition distanceDefinition,
            BaseProfileEntityFactory factory) :
        base(civilModel, referenceLinearEntity2d, pointSelectionOnTarget, profileAdjustment, deltaz, distanceDefinition)
        {
            // 3d reference with a separate for-slope plan entity. Unlike the plan-reference
            // variant with a for-slope entity, this one leaves the stored slope style at its
            // default.
            this.AddMandatoryReferenceEntity((uint)ReferenceTag.ReferenceLinearEntity3d, referenceLinearEntity3d);
            this.AddMandatoryReferenceEntity((uint)ReferenceTag.ForSlopeLinearEntity2d, forSlopeLinearEntity2dInPlan);
            m_slopeDefinitionMethod = slopeDefinitionMethod;
            m_varSlopeDefinitionEntityHolder.ObjectReference = varSlope;
            varSlope.ProfileEntityRuleHolder.ObjectReference = this;
            this.SetDistanceDefinition(distanceDefinition);
            this.CreateGeometry(factory, false);
        }

        /// <summary>
        /// Public constructor with linear entity in plan as reference and for slope 2d in plan
        /// </summary>
        /// <param name="civilModel"></param>
        /// <param name="referenceLinearEntity3d"></param>
        /// <param name="referenceLinearEntity2dInPlan"></param>
        /// <param name="forSlopeLinearEntity2dInPlan"></param>
        /// <param name="referenceLinearEntity2d"></param>
        /// <param name="slopeDefinitionMethod"></param>
        /// <param name="varSlope"></param>
        /// <param name="deltaz"></param>
        /// <param name="pointSelectionOnTarget"></param>
        /// <param name="profileAdjustment"></param>
        /// <param name="distanceDefinition"></param>
        /// <param name="factory"></param>
        public ProfileByProjectingLinEnt3dSlopeRule(CivilModel civilModel,
            LinearEntity3d referenceLinearEntity3d,
            LinearEntity2dInPlan referenceLinearEntity2dInPlan,
            LinearEntity2dInPlan forSlopeLinearEntity2dInPlan,
            LinearEntity2d referenceLinearEntity2d,
            OptionEntry<SlopeDefinitionMethod> slopeDefinitionMethod,
            VariableSlopeDefinitionEntity varSlope,
            DeltaZEntry deltaz,
            OptionEntry<PointSelectionOption> pointSelectionOnTarget,
            OptionEntry<ProfileAdjustment> profileAdjustment,
            DistanceDefinition distanceDefinition,
            BaseProfileEntityFactory factory) :
        base(civilModel, referenceLinearEntity2d, pointSelectionOnTarget, profileAdjustment, deltaz, distanceDefinition)
        {
            // Registers both a 3d and a plan reference. Whenever a plan reference exists,
            // ToProjectReferenceLinearEntity3d and the plan-parent getter resolve through it and
            // ignore the 3d tag.
            this.AddMandatoryReferenceEntity((uint)ReferenceTag.ReferenceLinearEntity3d, referenceLinearEntity3d);
            this.AddMandatoryReferenceEntity((uint)ReferenceTag.ReferenceLinearEntity2d, referenceLinearEntity2dInPlan);
            this.AddMandatoryReferenceEntity((uint)ReferenceTag.ForSlopeLinearEntity2d, forSlopeLinearEntity2dInPlan);
            m_slopeDefinitionMethod = slopeDefinitionMethod;
            m_varSlopeDefinitionEntityHolder.ObjectReference = varSlope;
            varSlope.ProfileEntityRuleHolder.ObjectReference = this;
            this.SetDistanceDefinition(distanceDefinition);
            this.CreateGeometry(factory, false);
        }

        /// <summary>
        /// Public constructor for complex construciton
        /// </summary>
        /// <param name="civilModel"></param>
        /// <param name="referenceLinearEntity3d"></param>
        /// <param name="referenceLinearEntity2dInPlan"></param>
        /// <param name="forSlopeLinearEntity2dInPlan"></param>
        /// <param name="referenceLinearEntity2d"></param>
        /// <param name="slopeDefinitionMethod"></param>
        /// <param name="slopeStyle"></param>
        /// <param name="startSlope"></param>
        /// <param name="endSlope"></param>
        /// <param name="slopeReferencingTarget"></param>
        /// <param name="deltaz"></param>
        /// <param name="pointSelectionOnTarget"></param>
        /// <param name="profileAdjustment"></param>
        /// <param name="distanceDefinition"></param>
        /// <param name="factory"></param>
        public ProfileByProjectingLinEnt3dSlopeRule(CivilModel civilModel,
            LinearEntity3d referenceLinearEntity3d,
            LinearEntity2dInPlan referenceLinearEntity2dInPlan,
            LinearEntity2dInPlan forSlopeLinearEntity2dInPlan,
            LinearEntity2d referenceLinearEntity2d,
            OptionEntry<SlopeDefinitionMethod> slopeDefinitionMethod,
            OptionEntry<ComplexSlopeStyle> slopeStyle,
            SlopeEntry startSlope,
            SlopeEntry endSlope,
            BoolEntry slopeReferencingTarget,
            DeltaZEntry deltaz,
            OptionEntry<PointSelectionOption> pointSelectionOnTarget,
            OptionEntry<ProfileAdjustment> profileAdjustment,
            DistanceDefinition distanceDefinition,
            BaseProfileEntityFactory factory) :
        base(civilModel, referenceLinearEntity2d, pointSelectionOnTarget, profileAdjustment, deltaz, distanceDefinition)
        {
            // In the complex constructors every reference is optional. A null reference is simply
            // not registered, and the getters then fall back to the other tag or return null.
            if (referenceLinearEntity3d != null)
                this.AddMandatoryReferenceEntity((uint)ReferenceTag.ReferenceLinearEntity3d, referenceLinearEntity3d);

            if (referenceLinearEntity2dInPlan != null)
                this.AddMandatoryReferenceEntity((uint)ReferenceTag.ReferenceLinearEntity2d, referenceLinearEntity2dInPlan);

            if (forSlopeLinearEntity2dInPlan != null)
                this.AddMandatoryReferenceEntity((uint)ReferenceTag.ForSlopeLinearEntity2d, forSlopeLinearEntity2dInPlan);

            m_slopeDefinitionMethod = slopeDefinitionMethod;
            m_slopeStyle = slopeStyle;
            // Slope gets its own entry holding a copy of the start value, so Slope is non-null.
            // StartSlope is also non-null, which sends ConstructTarget to the segment routine with
            // Method2 instead of the simple path.
            SlopeEntry slope = new SlopeEntry(startSlope.Value);    //Copy Start Slope value to Slope Entry.
            this.AddEntry((uint)EntryTag.Slope, slope);
            this.AddEntry((uint)EntryTag.StartSlope, startSlope);
            this.AddEntry((uint)EntryTag.EndSlope, endSlope);
            this.SetDistanceDefinition(distanceDefinition);
            // A new BoolEntry is built from the passed value, so later changes to the caller's
            // entry object do not reach this rule.
            IsSlopeDefinedForTarget = new BoolEntry(slopeReferencingTarget.Value);

            // Built only after the style, the start and end slopes and the target flag are set,
            // because the Method2 evaluation reads all of them through GetEvaluationParameters.
            this.CreateGeometry(factory, false);
        }

        /// <summary>
        /// Public constructorfor vertical offset definition
        /// </summary>
        /// <param name="civilModel"></param>
        /// <param name="referenceLinearEntity3d"></param>
        /// <param name="referenceLinearEntity2dInPlan"></param>
        /// <param name="forSlopeLinearEntity2dInPlan"></param>
        /// <param name="referenceLinearEntity2d"></param>
        /// <param name="slopeDefinitionMethod"></param>
        /// <param name="slopeStyle"></param>
        /// <param name="startVerticalOffset"></param>
        /// <param name="endVerticalOffset"></param>
        /// <param name="deltaz"></param>
        /// <param name="pointSelectionOnTarget"></param>
        /// <param name="profileAdjustment"></param>
        /// <param name="distanceDefinition"></param>
        /// <param name="factory"></param>
        public ProfileByProjectingLinEnt3dSlopeRule(CivilModel civilModel,
            LinearEntity3d referenceLinearEntity3d,
            LinearEntity2dInPlan referenceLinearEntity2dInPlan,
            LinearEntity2dInPlan forSlopeLinearEntity2dInPlan,
            LinearEntity2d referenceLinearEntity2d,
            OptionEntry<SlopeDefinitionMethod> slopeDefinitionMethod,
            OptionEntry<ComplexSlopeStyle> slopeStyle,
            DeltaZEntry startVerticalOffset,
            DeltaZEntry endVerticalOffset,
            DeltaZEntry deltaz,
            OptionEntry<PointSelectionOption> pointSelectionOnTarget,
            OptionEntry<ProfileAdjustment> profileAdjustment,
            DistanceDefinition distanceDefinition,
            BaseProfileEntityFactory factory) :
        base(civilModel, referenceLinearEntity2d, pointSelectionOnTarget, profileAdjustment, deltaz, distanceDefinition)
        {
            if (referenceLinearEntity3d != null)
                this.AddMandatoryReferenceEntity((uint)ReferenceTag.ReferenceLinearEntity3d, referenceLinearEntity3d);

            if (referenceLinearEntity2dInPlan != null)
                this.AddMandatoryReferenceEntity((uint)ReferenceTag.ReferenceLinearEntity2d, referenceLinearEntity2dInPlan);

            if (forSlopeLinearEntity2dInPlan != null)
                this.AddMandatoryReferenceEntity((uint)ReferenceTag.ForSlopeLinearEntity2d, forSlopeLinearEntity2dInPlan);

            m_slopeDefinitionMethod = slopeDefinitionMethod;
            m_slopeStyle = slopeStyle;
            // Stores the start and end vertical offsets under their own tags. In Method2 these
            // offsets take the place of slope values: they are added straight to the elevation,
            // and deltaZ is suppressed except for the Constant style.
            this.AddEntry((uint)EntryTag.StartVerticalOffset, startVerticalOffset);
            this.AddEntry((uint)EntryTag.EndVerticalOffset, endVerticalOffset);
            this.SetDistanceDefinition(distanceDefinition);
            this.CreateGeometry(factory, false);
        }

        /// <summary>
        /// Public constructor for variable slope definitions
        /// </summary>
        /// <param name="civilModel"></param>
        /// <param name="referenceLinearEntity3d"></param>
        /// <param name="referenceLinearEntity2dInPlan"></param>
        /// <param name="forSlopeLinearEntity2dInPlan"></param>
        /// <param name="referenceLinearEntity2d"></param>
        /// <param name="slopeDefinitionMethod"></param>
        /// <param name="varSlope"></param>
        /// <param name="deltaz"></param>
        /// <param name="pointSelectionOnTarget"></param>
        /// <param name="profileAdjustment"></param>
        /// <param name="distanceDefinition"></param>
        /// <param name="startVerticalOffset"></param>
        /// <param name="endVerticalOffset"></param>
        /// <param name="factory"></param>
        public ProfileByProjectingLinEnt3dSlopeRule(CivilModel civilModel,
            LinearEntity3d referenceLinearEntity3d,
            LinearEntity2dInPlan referenceLinearEntity2dInPlan,
            LinearEntity2dInPlan forSlopeLinearEntity2dInPlan,
            LinearEntity2d referenceLinearEntity2d,
            OptionEntry<SlopeDefinitionMethod> slopeDefinitionMethod,
            VariableSlopeDefinitionEntity varSlope,
            DeltaZEntry startVerticalOffset,
            DeltaZEntry endVerticalOffset,
            DeltaZEntry deltaz,
            OptionEntry<PointSelectionOption> pointSelectionOnTarget,
            OptionEntry<ProfileAdjustment> profileAdjustment,
            DistanceDefinition distanceDefinition,
            BaseProfileEntityFactory factory) :
        base(civilModel, referenceLinearEntity2d, pointSelectionOnTarget, profileAdjustment, deltaz, distanceDefinition)
        {
            if (referenceLinearEntity3d != null)
                this.AddMandatoryReferenceEntity((uint)ReferenceTag.ReferenceLinearEntity3d, referenceLinearEntity3d);

            if (referenceLinearEntity2dInPlan != null)
                this.AddMandatoryReferenceEntity((uint)ReferenceTag.ReferenceLinearEntity2d, referenceLinearEntity2dInPlan);

            if (forSlopeLinearEntity2dInPlan != null)
                this.AddMandatoryReferenceEntity((uint)ReferenceTag.ForSlopeLinearEntity2d, forSlopeLinearEntity2dInPlan);

            m_slopeDefinitionMethod = slopeDefinitionMethod;
            // Combines a variable slope entity with fallback vertical offsets. StartVerticalOffset
            // and EndVerticalOffset prefer the first range's offsets and use these entries only
            // when that range has none.
            m_varSlopeDefinitionEntityHolder.ObjectReference = varSlope;
            varSlope.ProfileEntityRuleHolder.ObjectReference = this;
            // When both offsets resolve to non-null, the segment routine runs Method1 and then a
            // second Linear Method2 pass. That second pass layers the interpolated offset onto the
            // Method1 elevation.
            this.AddEntry((uint)EntryTag.StartVerticalOffset, startVerticalOffset);
            this.AddEntry((uint)EntryTag.EndVerticalOffset, endVerticalOffset);
            this.SetDistanceDefinition(distanceDefinition);
            this.CreateGeometry(factory, false);
        }

        /// <summary>
        /// Returns slope entry used for slope definition
        /// </summary>
        public SlopeEntry Slope
        {
            // Reads the single slope entry. The simple projection path and the centroid path use
            // it, and ConstructTarget treats a null result as a reason to take the segment
            // routine.
            get { return (SlopeEntry)GetEntry((uint)EntryTag.Slope); }
        }

        /// <summary>
        /// Returns start slope if slope method is 
        /// ProfileSlopeStartSlope and variable slope method returns null
        /// </summary>
        public SlopeEntry StartSlope
        {
            get
            {
                // A held variable entity always wins: its first range's start slope is returned
                // even when this rule has its own StartSlope entry.
                if (VariableSlopeDefinitionEntity != null)
                {
                    return VariableSlopeDefinitionEntity.GetDistanceAlongSlopeEntity(0).ReferenceStartSlopeEntry;
                }
                return (SlopeEntry)GetEntry((uint)EntryTag.StartSlope);
            }
        }

        /// <summary>
        /// Returns start deltaZ if slope method is ProfileSlopeVerticalOffset
        /// and variable sope retuns null
        /// </summary>
        public DeltaZEntry StartVerticalOffset
        {
            get
            {
                DeltaZEntry startVerticalOffset = null;
                if (VariableSlopeDefinitionEntity != null)
                {
                    startVerticalOffset = VariableSlopeDefinitionEntity.GetDistanceAlongSlopeEntity(0).ReferenceStartOffsetEntry;
                }
                // Unlike StartSlope, a null offset from the first range falls through to this
                // rule's own entry. Offsets set by the vertical-offset constructors therefore
                // still apply alongside a variable entity.
                if (startVerticalOffset == null)
                    return (DeltaZEntry)GetEntry((uint)EntryTag.StartVerticalOffset);
                else
                    return startVerticalOffset;
            }
        }

        /// <summary>
        /// Returns option entry for slope style 
        /// </summary>
        public OptionEntry<ComplexSlopeStyle> SlopeStyle
        {
            get
            {
                // Reads and writes are not symmetric. While a variable entity is held, reads
                // return the first range's style, but writes still go to m_slopeStyle;
                // SlopeStyleForPersist reads the stored value.
                if (VariableSlopeDefinitionEntity != null)
                {
                    return VariableSlopeDefinitionEntity.GetDistanceAlongSlopeEntity(0).SlopeStyle;
                }
                return m_slopeStyle;
            }
            set
            {
                m_slopeStyle = value;
            }
        }

        /// <summary>
        /// slope sytle for persist purpose only
        /// </summary>
        internal OptionEntry<ComplexSlopeStyle> SlopeStyleForPersist
        {
            // Skips the variable entity lookup, so the stored style is read and written as it is.
            get
            {
                return m_slopeStyle;
            }
            set
            {
                m_slopeStyle = value;
            }
        }

        /// <summary>
        /// Returns option entry  for slope defintions
        /// </summary>
        public OptionEntry<SlopeDefinitionMethod> SlopeDefnitionMethod
        {
            get { return m_slopeDefinitionMethod; }
            set
            {
                m_slopeDefinitionMethod = value;
            }
        }

        /// <summary>
        /// Returns variable slope definition entity if set or else null
        /// </summary>
        public VariableSlopeDefinitionEntity VariableSlopeDefinitionEntity
        {
            // Casts whatever the holder contains. The result is null when no variable slope
            // constructor stored an entity, and the slope getters and ConstructTarget test for
            // this before anything else.
            get { return (VariableSlopeDefinitionEntity)VariableSlopeDefinitionEntityHolder.ObjectReference; }
        }

        /// <summary>
        /// Returns end length entry to be used when slope is defined by planEntity
        /// </summary>
        public DistanceEntry EndLength
        {
            get { return (DistanceEntry)GetEntry((uint)EntryTag.EndLength); }
        }

        /// <summary>
        /// Returns end slope entry if slope definition is planEntity
        /// and variable slope definition entity is null
        /// </summary>
        public SlopeEntry EndSlope
        {
            get
            {
                // Mirrors StartSlope: a held variable entity's first range decides, and this
                // rule's EndSlope entry is used only without one.
                if (VariableSlopeDefinitionEntity != null)
                {
                    return VariableSlopeDefinitionEntity.GetDistanceAlongSlopeEntity(0).ReferenceEndSlopeEntry;
                }
                return (SlopeEntry)GetEntry((uint)EntryTag.EndSlope);
            }
        }

        /// <summary>
        /// returns endDeltaZ if slope method is profile slope vertical offset and 
        /// variable slopedefinitio methods returns null
        /// </summary>
        public DeltaZEntry EndVerticalOffset
        {
            get
            {
                DeltaZEntry endVerticalOffset = null;
                if (VariableSlopeDefinitionEntity != null)
                {
                    endVerticalOffset = VariableSlopeDefinitionEntity.GetDistanceAlongSlopeEntity(0).ReferenceEndOffsetEntry;
                }
                // Same fallback as StartVerticalOffset: the rule's own entry is used when no
                // variable entity is held or when its first range has no end offset.
                if (endVerticalOffset == null)
                    return (DeltaZEntry)GetEntry((uint)EntryTag.EndVerticalOffset);
                else
                    return endVerticalOffset;
            }
        }

        /// <summary>
        /// Returns the distance entry value of arc length1
        /// </summary>
        public DistanceEntry ArcLength1
        {
            // Reads the first range directly with no null check, so it needs a held variable slope
            // entity. The ReverseCircular style in CalculateElevationMethod1 compares the local
            // distance against these lengths range by range.
            get { return VariableSlopeDefinitionEntity.GetDistanceAlongSlopeEntity(0).ReferenceArcLength1Entry; }
        }

        /// <summary>
        /// Returns the distance entry value of arc length2
        /// </summary>
        public DistanceEntry ArcLength2
        {
            get { return VariableSlopeDefinitionEntity.GetDistanceAlongSlopeEntity(0).ReferenceArcLength2Entry; }
        }

        /// <summary>
        /// Returns the VelocityEntry object of design speed
        /// </summary>
        public VelocityEntry DesignSpeed
        {
            // Also needs a held variable entity. The SuperElevation style squares this speed and
            // multiplies it by the point's curvature.
            get { return VariableSlopeDefinitionEntity.GetDistanceAlongSlopeEntity(0).ReferenceDesignSpeedEntry; }
        }

        /// <summary>
        /// Returns reference2d entity which has the same profile as target, 
        /// For complex construction
        /// </summary>
        protected override LinearEntity2dInPlan ToProjectReferenceLinearEntity2dParentLinearEntity2dInPlanDirect
        {
            get
            {
                // Returns only the plan reference, with no fallback to the 3d tag.
                return GetReferenceEntity<LinearEntity2dInPlan>((uint)ReferenceTag.ReferenceLinearEntity2d);
            }
        }

        /// <summary>
        /// Returns the reference linear entity 3d
        /// </summary>
        protected override LinearEntity3d ToProjectReferenceLinearEntity3dDirect
        {
            // Returns the raw 3d tag, which is null when the rule was built with only a plan
            // reference.
            get { return GetReferenceEntity<LinearEntity3d>((uint)ReferenceTag.ReferenceLinearEntity3d); }
        }

        /// <summary>
        /// Returns reference entity3d or 3d from plan
        /// </summary>
        public LinearEntity3d ToProjectReferenceLinearEntity3d
        {
            get
            {
                // Checks the plan reference first and returns its active 3d entity. The 3d tag is
                // consulted only when no plan reference is registered, and the result is null when
                // neither exists.
                LinearEntity2dInPlan linEnt = GetReferenceEntity<LinearEntity2dInPlan>((uint)ReferenceTag.ReferenceLinearEntity2d);
                if (linEnt != null)
                {
                    return linEnt.ActiveLinearEntity3d;
                }
                LinearEntity3d linEnt3 = GetReferenceEntity<LinearEntity3d>((uint)ReferenceTag.ReferenceLinearEntity3d);
                if (linEnt3 != null)
                    return linEnt3;
                return null;
            }
        }

        /// <summary>
        /// Returns reference entity in plan or the parent in plan of the reference entity 3d
        /// </summary>
        internal override LinearEntity2dInPlan ToProjectReferenceLinearEntity3dParentLinearEntity2dInPlan
        {
            get
            {
                // Same precedence as ToProjectReferenceLinearEntity3d: the plan reference itself,
                // otherwise the 3d reference's parent in plan. The simple path stamps Z through
                // this entity's active compound element, and the segment routine uses it as the
                // to-project plan entity.
                LinearEntity2dInPlan linEnt = GetReferenceEntity<LinearEntity2dInPlan>((uint)ReferenceTag.ReferenceLinearEntity2d);
                if (linEnt != null)
                {
                    return linEnt;
                }
                LinearEntity3d linEnt3 = GetReferenceEntity<LinearEntity3d>((uint)ReferenceTag.ReferenceLinearEntity3d);
                if (linEnt3 != null)
                    return linEnt3.ParentActiveLinearEntity2dInPlan;
                return null;
            }
        }

        /// <summary>
        /// Gets the reference2d entity and  ignores reference3d
        /// </summary>
        private LinearEntity2dInPlan ToProjectReferenceLinearEntity2d
        {
            get
            {
                // Private and without fallback, so GetLinear2dReferenceInterest matches only a
                // registered plan reference.
                return GetReferenceEntity<LinearEntity2dInPlan>((uint)ReferenceTag.ReferenceLinearEntity2d);
            }
        }

        /// <summary>
        /// Returns to project feaeturized entity
        /// </summary>
        public override FeaturizedEntity ToProjectFeaturizedEntity
        {
            // Exposes the resolved 3d source, so the plan-reference precedence above also decides
            // the featurized entity.
            get { return ToProjectReferenceLinearEntity3d; }
        }

        /// <summary>
        /// Returns (3d) slope entity or entity in plan from which z value is taken
        /// </summary>
        public LinearEntity3d ForSlopeLinearEntity3d
        {
            get
            {
                // Checks the for-slope plan entity first, then the ForSlopeLinearEntity3d tag.
                // When this returns non-null, the segment routine needs plan and profile
                // definitions from it; otherwise it returns no profile.
                LinearEntity2dInPlan linEnt = GetReferenceEntity<LinearEntity2dInPlan>((uint)ReferenceTag.ForSlopeLinearEntity2d);
                if (linEnt != null)
                {
                    return linEnt.ActiveLinearEntity3d;
                }
                LinearEntity3d linEnt3 = GetReferenceEntity<LinearEntity3d>((uint)ReferenceTag.ForSlopeLinearEntity3d);
                if (linEnt3 != null)
                    return linEnt3;
                return null;
            }
        }

        /// <summary>
        /// for persist purpose only
        /// </summary>
        public LinearEntity2dInPlan ForSlopeLinearEntity3dParentLinearEntity2dInPlan
        {
            get
            {
                // Feeds the segment routine, which takes plan and profile definitions from this
                // entity's active compound element when it has one.
                LinearEntity2dInPlan linEnt = GetReferenceEntity<LinearEntity2dInPlan>((uint)ReferenceTag.ForSlopeLinearEntity2d);
                if (linEnt != null)
                {
                    return linEnt;
                }
                LinearEntity3d linEnt3 = GetReferenceEntity<LinearEntity3d>((uint)ReferenceTag.ForSlopeLinearEntity3d);
                if (linEnt3 != null)
                    return linEnt3.ParentActiveLinearEntity2dInPlan;
                return null;
            }
        }

        public LinearEntity2dInPlan ForSlopeLinearEntity2d
        {
            get
            {
                // Returns the for-slope plan entity only; GetLinear2dReferenceInterest compares
                // against it.
                return GetReferenceEntity<LinearEntity2dInPlan>((uint)ReferenceTag.ForSlopeLinearEntity2d);
            }
        }

        /// <summary>
        /// Gets or sets the SlopeInfo Option
        /// can be  profile Line in 2d plan as target or as feaurized target
        /// </summary>
        public BoolEntry IsSlopeDefinedForTarget
        {
            get
            {
                return m_isSlopeDefinedForTargetElement;
            }
            set
            {
                m_isSlopeDefinedForTargetElement = value;
            }
        }

        /// <summary>
        /// returns false as the rule doesnt create targer as representation of projected element
        /// </summary>
        protected override bool TargetIsRepresentationOfProjectedElement
        {
            get
            {
                return false;
            }
        }

        /// <summary>
        /// Checks whether a change impacts the given reference entity
        /// </summary>
        /// <param name="changeInfo"></param>
        /// <param name="referenceEntity"></param>
        /// <returns></returns>
        private bool GetImpactsReference(ObjectChangeInfo changeInfo, LinearEntity referenceEntity)
        {
            // A change counts only when it concerns the reference object itself. That means any
            // change on its application data or, for a plan entity, an embedded change whose
            // object is its active 3d entity and which is on that entity's application data.
            if (changeInfo.CLRObject == referenceEntity)
            {
                if (changeInfo.IsOnApplicationData)
                {
                    return true;
                }

                LinearEntity2dInPlan parentLinearEntity2dInPlan = referenceEntity as LinearEntity2dInPlan;
                if (parentLinearEntity2dInPlan != null && changeInfo.IsOnEmbedded
                    && changeInfo.EmbeddedObjectChange.CLRObject == parentLinearEntity2dInPlan.ActiveLinearEntity3d
                    && changeInfo.EmbeddedObjectChange.IsOnApplicationData)
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Returns the interest of the rule in the given 2d reference entity
        /// </summary>
        /// <param name="entity"></param>
        /// <returns></returns>
        protected override Linear2dReferenceInterest GetLinear2dReferenceInterest(LinearEntity2d entity)
        {
            // Both the plan reference and the for-slope plan entity contribute through their
            // active 3d entities, so their interest is Active3dGeometry. Any other entity is left
            // to the base rule.
            if (entity == ToProjectReferenceLinearEntity2d ||
                    entity == ForSlopeLinearEntity2d)
            {
                return Linear2dReferenceInterest.Active3dGeometry;
            }
            return base.GetLinear2dReferenceInterest(entity);
        }

        /// <summary>
        /// Constructs the target profile
        /// </summary>
        /// <param name="closedPlanGeometry"></param>
        /// <param name="profileSpaceRange"></param>
        /// <returns></returns>
        protected override ProfileElement ConstructTarget(bool closedPlanGeometry, double profileSpaceRange)
        {
            // No 3d source geometry means there is nothing to project, so no profile is produced.
            if (this.ToProjectReferenceLinearEntity3dBaseGeometry == null)
                return null;
            // Custom point selection replaces projection with a single flat line at one computed
            // elevation.
            if (ElementPointSelectionOption.Value == PointSelectionOption.Custom)
            {
                return ConstructTargetCentroidMethod();
            }
            // The segment routine handles a variable entity, a missing single slope or a complex
            // start slope. Only a plain Slope entry without these reaches the simple projection
            // below.
            if (VariableSlopeDefinitionEntity != null || Slope == null || StartSlope != null)
            {
                return ConstructTargetVariableSlopeMethod();
            }
            // The 3d source is turned into points at the default tolerance. Fewer than two points
            // give no line to project.
            LinearPointCollection pntsToProject = ToProjectReferenceLinearEntity3dBaseGeometry.GetLinearPointCollectionFromLineString(Helpers.DefaultPointToPointTolerance);
            if (pntsToProject == null || pntsToProject.Count < 2)
                return null;

            // The reference geometry supplies the points the source is projected onto, chosen by
            // the rule's point selection option.
            LinearPointCollection thisPointCol = ReferenceGeometry.
                GetLinearPointCollectionBySelection(ElementPointSelectionOption.Value, 0, 0,
                Helpers.DefaultCurveStroking, Helpers.DefaultPointToPointTolerance);
            thisPointCol.ResetToUseChordDistanceAlong();
            // The projection pairs points of the two collections. PointOnThis and PointOnProjected
            // are walked in parallel below, with PointOnProjected indexed backwards when
            // PointOnProjectedReversed is set.
            LinearPointProjectionResult projResult = thisPointCol.Project(pntsToProject, ProjectionBackOption.ToLinear, true, ComparisonHelpers.DISTANCE_TOLERANCE);
            if (projResult == null)
                return null;

            int pointOnThisIdx = 0;
            IEnumerator pntOnProjecteden = projResult.PointOnThis.GetEnumerator();
            // When the source has a plan parent with an active compound element, that element's
            // SetPointsZ runs on PointOnThis before the loop reads those points.
            if (ToProjectReferenceLinearEntity3dParentLinearEntity2dInPlan != null && ToProjectReferenceLinearEntity3dParentLinearEntity2dInPlan.ActiveCompoundElement != null)
            {
                ToProjectReferenceLinearEntity3dParentLinearEntity2dInPlan.ActiveCompoundElement.SetPointsZ(projResult.PointOnThis);
            }
            int index = 0;
            while (pntOnProjecteden.MoveNext())
            {
                LinearPoint otherPoint = pntOnProjecteden.Current as LinearPoint;

                // Keeps the indices aligned even when the projected side runs backwards. With 5
                // points and the reversed flag set, step 0 writes index 4 and step 4 writes index
                // 0.
                index = pointOnThisIdx;
                if (projResult.PointOnProjectedReversed)
                    index = projResult.PointOnProjected.Count - pointOnThisIdx - 1;

                LinearPoint pointOnProjected = projResult.PointOnProjected[index];

                DPoint3d otherPt = otherPoint.Coordinates;
                DPoint3d pointOnProjectedPt = pointOnProjected.Coordinates;

                // The plan distance ignores Z, so the slope acts only over the horizontal gap
                // between the paired points.
                double distXY = otherPt.DistanceXY(pointOnProjectedPt);
                double pointOnProjectedElevation = pntsToProject.GetZAtDistance(otherPoint.DistanceAlong);
                // Elevation is the source Z at the point's distance along, plus Slope times the
                // plan distance, plus DeltaZ. For Z 100, slope 0.02, plan distance 5 and DeltaZ
                // 0.3, the point gets 100.4.
                pointOnProjectedElevation = pointOnProjectedElevation + Slope.Value * distXY + DeltaZ.Value;
                projResult.PointOnProjected.SetZForPoint(index, pointOnProjectedElevation);

                pointOnThisIdx++;
            }

            // The profile adjustment option is applied once to the whole finished profile by the
            // helper, not point by point.
            ProfileElement resultProfile = Helpers.ApplyProfileAdjustment(projResult.PointOnProjected.Profile, ProfileAdjustmentOption.Value);
            // The helper derives a shift from the reference 2d entity's base geometry and its
            // extended interval geometry. A non-zero shift moves the whole profile along X; zero
            // leaves the profile as built.
            double shiftVal = Helpers.GetProfileShiftForExtendedGeoemtry(ReferenceLinearEntity2d.BaseGeometry, ReferenceLinearEntity2d.BaseIntervalExtendedGeometry);
            if (shiftVal != 0)
                resultProfile = resultProfile.GetShiftedProfileAlongX(shiftVal);

            return resultProfile;
        }

        /// <summary>
        /// Constructs a flat target profile from the centroid of the reference element
        /// </summary>
        /// <returns></returns>
        private ProfileElement ConstructTargetCentroidMethod()
        {
            DPoint3d centroid = new DPoint3d(0, 0, 0);
            // These are exact type checks. Only ClosedLinearComplex and ClosedLineString use the
            // true centroid; any other type, including a subclass of these, uses the point halfway
            // along, so a length of 80 gives the point at 40.
            if (ReferenceLinearElementAdjusted.GetType() == typeof(ClosedLinearComplex) ||
                ReferenceLinearElementAdjusted.GetType() == typeof(ClosedLineString))
            {
                centroid = ReferenceLinearElementAdjusted.GetCentroid();
            }
            else
            {
                centroid = ReferenceLinearElementAdjusted.GetPointAtDistanceOffset(ReferenceLinearElementAdjusted.Length / 2).Coordinates;
            }
            // The centroid is projected perpendicularly onto the source's parent plan geometry.
            // The plan distance between the two is the run for the slope term below.
            LinearPoint linPoint = ToProjectReferenceLinearEntity3d.ParentActiveLinearEntity2dInPlan.BaseGeometry.ProjectPointOnPerpendicular(centroid);
            LinearPointCollection vertices = ToProjectReferenceLinearEntity3dParentLinearEntity2dInPlan.ActiveLinearPointCollection;

            DPoint3d pnt = linPoint.Coordinates;
            double distXY = centroid.DistanceXY(pnt);
            double elev = 0;
            // The base elevation follows the adjustment option. None uses the source Z at the
            // projected distance, Maximum and Minimum use the highest or lowest profile elevation,
            // and any other value leaves it at 0.
            if (ProfileAdjustmentOption.Value == ProfileAdjustment.None)
            {
                elev = vertices.GetZAtDistance(linPoint.DistanceAlong);
            }
            else if (ProfileAdjustmentOption.Value == ProfileAdjustment.Maximum)
            {
                elev = vertices.Profile.Range.High.Y;
            }
            else if (ProfileAdjustmentOption.Value == ProfileAdjustment.Minimum)
            {
                elev = vertices.Profile.Range.Low.Y;
            }

            // A null Slope adds nothing. Otherwise, for example, base 50, slope -0.02 and plan
            // distance 10 give 49.8, and that single elevation spans the line from 0 to the
            // adjusted reference length.
            elev = elev + (Slope != null ? Slope.Value * distXY : 0);
            DPoint3d pt1 = new DPoint3d(0, elev, 0);
            DPoint3d pt2 = new DPoint3d(ReferenceLinearElementAdjusted.Length, elev, 0);
            return new ProfileLine(pt1, pt2);
        }

        /// <summary>
        /// Constructs the target profile using the variable slope definition
        /// </summary>
        /// <returns></returns>
        private ProfileElement ConstructTargetVariableSlopeMethod()
        {
            // Method1 evaluates range by range from the variable entity. Method2 uses the rule's
            // own start and end entries and style, resolved once.
            SlopeEvaluationArgs args = GetEvaluationParameters(VariableSlopeDefinitionEntity != null ? SlopeCalculationMethod.Method1 : SlopeCalculationMethod.Method2);
            return ConstructSingleTargetVariableSlopeMethodBySegments(args);
        }

        /// <summary>
        /// Returns the start distance according to the distance definition method
        /// </summary>
        /// <param name="method"></param>
        /// <param name="planDefinition"></param>
        /// <param name="startdist"></param>
        /// <returns></returns>
        static private double GetStartDistance(DistanceDefinitionMethod method, LinearElement planDefinition, double startdist)
        {
            // UsingPlanGeometry ignores the stored distance and takes the plan element's own start
            // distance; any other method keeps the passed value.
            if (method == DistanceDefinitionMethod.UsingPlanGeometry)
                return planDefinition.StartPoint.DistanceAlong;
            return startdist;
        }

        /// <summary>
        /// Returns the end distance according to the distance definition method
        /// </summary>
        /// <param name="method"></param>
        /// <param name="planDefinition"></param>
        /// <param name="enddist"></param>
        /// <returns></returns>
        static private double GetEndDistance(DistanceDefinitionMethod method, LinearElement planDefinition, double enddist)
        {
            // Mirror of GetStartDistance for the end: UsingPlanGeometry takes the plan element's
            // end distance, and any other method keeps the passed value.
            if (method == DistanceDefinitionMethod.UsingPlanGeometry)
                return planDefinition.EndPoint.DistanceAlong;
            return enddist;
        }

        /// <summary>
        /// Calculates the elevation of a point using the variable slope definition entity
        /// </summary>
        /// <param name="variableSlopeDefinitionEntity"></param>
        /// <param name="distanceOnPlanToProjectElement"></param>
        /// <param name="elevationOnToProjectElement"></param>
        /// <param name="deltaZ"></param>
        /// <param name="pointToProject"></param>
        /// <param name="pointOnForSlpeElement"></param>
        /// <param name="start"></param>
        /// <param name="localDistance"></param>
        /// <param name="rangeDistance"></param>
        /// <param name="startSlopeValue"></param>
        /// <param name="endSlopeValue"></param>
        /// <param name="distance"></param>
        /// <param name="cub1"></param>
        /// <param name="cub2"></param>
        /// <param name="cub3"></param>
        /// <param name="cub4"></param>
        /// <param name="closedRef"></param>
        /// <param name="slopeSign"></param>
        /// <returns></returns>
        static private double CalculateElevationMethod1(VariableSlopeDefinitionEntity variableSlopeDefinitionEntity,
            double distanceOnPlanToProjectElement,
            double elevationOnToProjectElement,
            DeltaZEntry deltaZ, LinearPoint pointToProject,
            DPoint3d pointOnForSlpeElement, DPoint3d start,
            double localDistance, double rangeDistance, double startSlopeValue,
            double endSlopeValue, double distance, double cub1,
            double cub2, double cub3, double cub4, bool closedRef, double slopeSign)
        {
            // A point outside every variable range keeps its to-project elevation unchanged, with
            // no deltaZ or slope added.
            int index = GetDistanceAlongEntityIndex(variableSlopeDefinitionEntity, distanceOnPlanToProjectElement);
            if (index == -1)
                return elevationOnToProjectElement;
            DistanceAlongSlopeEntity distAlongEntity = variableSlopeDefinitionEntity.GetDistanceAlongSlopeEntity(index);
            SlopeEntry stSlope = distAlongEntity.ReferenceStartSlopeEntry;
            DeltaZEntry stVerticalOffset = distAlongEntity.ReferenceStartOffsetEntry;
            // The start and end values come from the range containing the point.
            if (stSlope != null)
            {
                // A range defined by slopes wins over one defined by offsets. With neither, the
                // caller's start and end values are kept; the segment routine leaves these at 0
                // for Method1.
                startSlopeValue = stSlope.Value;
                endSlopeValue = distAlongEntity.ReferenceEndSlopeEntry.Value;
            }
            else if (stVerticalOffset != null)
            {
                startSlopeValue = stVerticalOffset.Value;
                endSlopeValue = distAlongEntity.ReferenceEndOffsetEntry.Value;
            }
            OptionEntry<ComplexSlopeStyle> slopeStyle = distAlongEntity.SlopeStyle;
            VelocityEntry desSpeed = distAlongEntity.ReferenceDesignSpeedEntry;
            DistanceEntry arcLength1 = distAlongEntity.ReferenceArcLength1Entry;
            DistanceEntry arcLength2 = distAlongEntity.ReferenceArcLength2Entry;
            // ratio is the fraction of the range already covered. A zero-length range gives 0
            // instead of dividing by zero, so the ratio-based styles then return their start
            // value.
            double ratio = rangeDistance == 0 ? 0 : localDistance / rangeDistance;
            double slopeValue = 0;

            switch (slopeStyle.Value)
            {
                case ComplexSlopeStyle.Constant:
                    {
                        // Constant and Linear both interpolate in straight proportion: start 2,
                        // end 4 and ratio 0.25 give 2.5.
                        slopeValue = startSlopeValue + ratio * (endSlopeValue - startSlopeValue);
                        break;
                    }
                case ComplexSlopeStyle.Linear:
                    {
                        slopeValue = startSlopeValue + ratio * (endSlopeValue - startSlopeValue);
                        break;
                    }
                case ComplexSlopeStyle.ReverseBiquadratic:
                    {
                        // Two parabolas meet at mid range. Below ratio 0.5 the change grows as 2
                        // times the ratio squared; above it, the remaining change shrinks the same
                        // way toward the end. With start 2, end 4 and range 100, this gives 2.25
                        // at 25, 3 at 50 and 3.75 at 75.
                        slopeValue = startSlopeValue + 2 * ratio * ratio * (endSlopeValue - startSlopeValue);
                        if (ratio > 0.5)
                        {
                            slopeValue = startSlopeValue + (endSlopeValue - startSlopeValue) -
                                2 * (endSlopeValue - startSlopeValue) * (rangeDistance - localDistance) * (rangeDistance - localDistance) /
                                (rangeDistance * rangeDistance);
                        }
                        break;
                    }
                case ComplexSlopeStyle.ReverseCubic:
                    {
                        // Smoothstep form 3r² − 2r³, whose rate of change is zero at both ends.
                        // Start 2, end 4 and ratio 0.25 give 2 + 0.0625 × 2 × 2.5 = 2.3125.
                        slopeValue = startSlopeValue + ratio * ratio * (endSlopeValue - startSlopeValue) * (3 - 2 * ratio);
                        break;
                    }
                case ComplexSlopeStyle.ReverseSymmetrical:
                    {
                        // ReverseSymmetrical evaluates the same cubic expression as ReverseCubic.
                        slopeValue = startSlopeValue + ratio * ratio * (endSlopeValue - startSlopeValue) * (3 - 2 * ratio);
                        break;
                    }
                case ComplexSlopeStyle.Spline:
                    {
                        // Spline values come from the cubic coefficients passed by the caller,
                        // evaluated at the local distance. The result below replaces the elevation
                        // instead of being added to it.
                        slopeValue = cub1 * localDistance * localDistance * localDistance +
                        cub2 * localDistance * localDistance + cub3 * localDistance + cub4;
                        break;
                    }
                case ComplexSlopeStyle.ReverseCircular:
                    {
                        // The range is split into a circular transition over the first arc length,
                        // a straight middle with gradient m2, and a mirrored circular end over the
                        // last arc length. q1 and q2 are the change reached at the end of each
                        // arc, and r1 and r2 are the radii of circles through those chords. With
                        // lengths 10 and 10, range 100 and change 2, the divisor is 180, m2 is
                        // about 0.022, q1 about 0.111 and r1 about 450.1.
                        double radius1 = arcLength1.Value;
                        double radius2 = arcLength2.Value;
                        // localDistanceReversed is where the end arc begins; in the example, 100 −
                        // 10 = 90.
                        double localDistanceReversed = rangeDistance - radius2;
                        double changeInVerticalOffset = Math.Abs(endSlopeValue - startSlopeValue);
                        double m2 = 2.0 * changeInVerticalOffset / (2.0 * rangeDistance - (radius1 + radius2));
                        double q1 = radius1 * changeInVerticalOffset / (2.0 * rangeDistance - (radius1 + radius2));
                        double q2 = radius2 * changeInVerticalOffset / (2.0 * rangeDistance - (radius1 + radius2));
                        double r1 = ((radius1 * radius1) + (q1 * q1)) / (2.0 * q1);
                        double r2 = ((radius2 * radius2) + (q2 * q2)) / (2.0 * q2);
                        double y1 = 0.0;
                        double y2 = 0.0;
                        double y3 = 0.0;
                        // Each piece is computed only where it applies. At the boundaries both
                        // conditions can hold, and the later assignments below decide the result.
                        if (localDistance <= radius1)
                        {
                            y1 = (Math.Abs(r1) - Math.Sqrt((r1 * r1) - (localDistance * localDistance)));
                        }
                        if (radius1 <= localDistance)
                        {
                            y2 = q1 + (m2 * (localDistance - radius1));
                        }
                        if (localDistanceReversed <= localDistance)
                        {
                            y3 = changeInVerticalOffset - (Math.Abs(r2) - Math.Sqrt((r2 * r2) - ((rangeDistance - localDistance) * (rangeDistance - localDistance))));
                        }
                        // The pieces are built on the absolute change, so the direction of the
                        // change decides whether they are added or subtracted. At local distance 5
                        // in the example, y1 is about 0.028, giving start plus 0.028 for a rising
                        // range.
                        if (localDistance <= radius1 && endSlopeValue >= startSlopeValue)
                        {
                            slopeValue = startSlopeValue + y1;
                        }
                        if (localDistance <= radius1 && endSlopeValue < startSlopeValue)
                        {
                            slopeValue = startSlopeValue - y1;
                        }
                        if (radius1 <= localDistance && localDistance <= localDistanceReversed && endSlopeValue >= startSlopeValue)
                        {
                            slopeValue = startSlopeValue + y2;
                        }
                        if (radius1 <= localDistance && localDistance <= localDistanceReversed && endSlopeValue < startSlopeValue)
                        {
                            slopeValue = startSlopeValue - y2;
                        }
                        if (localDistance >= localDistanceReversed && endSlopeValue >= startSlopeValue)
                        {
                            slopeValue = startSlopeValue + y3;
                        }
                        if (localDistance >= localDistanceReversed && endSlopeValue < startSlopeValue)
                        {
                            slopeValue = startSlopeValue - y3;
                        }
                        break;
                    }
                case ComplexSlopeStyle.SuperElevation:
                    {
                        // The slope follows curvature times the squared design speed divided by
                        // 282.8, with the opposite sign to the curvature. Its magnitude is then
                        // raised to at least |start| and capped at |end|, in that order, so the
                        // end value wins if the two conflict.
                        double curvature = pointToProject.Curvature;
                        slopeValue = -(curvature * desSpeed.Value * desSpeed.Value) / 282.8;
                        double adjustedsign = 1;
                        // Zero curvature keeps the sign factor at 1, so the clamped values come
                        // out negative.
                        if (Math.Abs(curvature) > 0)
                            adjustedsign = Math.Abs(curvature) / curvature;
                        if (Math.Abs(slopeValue) < Math.Abs(startSlopeValue))
                            slopeValue = -Math.Abs(startSlopeValue) * adjustedsign;
                        if (Math.Abs(slopeValue) > Math.Abs(endSlopeValue))
                            slopeValue = -Math.Abs(endSlopeValue) * adjustedsign;
                        break;
                    }
                case ComplexSlopeStyle.Extension:
                    {
                        // The slope is rise over run from the second point to the first, times
                        // slopeSign. Coincident points give 0 instead of dividing by a zero plan
                        // distance; the segment routine passes its slope origin first and the
                        // projected point second.
                        if (ComparisonHelpers.PointsNearEqual(pointOnForSlpeElement, start))
                            slopeValue = 0;
                        else
                            slopeValue = slopeSign * (pointOnForSlpeElement.Z - start.Z) / pointOnForSlpeElement.DistanceXY(start);
                        break;
                    }
            }

            // do not add elevation when closed
            if (closedRef)
            {
                // For a closed reference, the base elevation is the point's own Z, which replaces
                // the value passed in.
                elevationOnToProjectElement = pointToProject.Coordinates.Z;
            }
            // DeltaZ is added only when the range has no start vertical offset; offset ranges
            // carry their own vertical shift.
            if (stVerticalOffset == null)
            {
                elevationOnToProjectElement += deltaZ.Value;
            }

            double sumSlope = elevationOnToProjectElement;
            // Spline replaces the elevation. Slope ranges and Extension add the slope times the
            // passed distance, which the segment routine sets to the plan distance. Offset ranges
            // and all remaining cases add the value directly, so elevation 100 and offset 0.3 give
            // 100.3.
            if (slopeStyle.Value == ComplexSlopeStyle.Spline)
                sumSlope = slopeValue;
            else if (stSlope != null || slopeStyle.Value == ComplexSlopeStyle.Extension)
            {
                sumSlope = elevationOnToProjectElement + slopeValue * distance;
            }
            else if (stVerticalOffset != null)
            {
                sumSlope = elevationOnToProjectElement + slopeValue;
            }

            else
                sumSlope = elevationOnToProjectElement + slopeValue;

            return sumSlope;
        }

        /// <summary>
        /// Calculates the elevation of a point using start and end slope or vertical offset values
        /// </summary>
        /// <param name="stSlope"></param>
        /// <param name="endSlope"></param>
        /// <param name="stVerticalOffset"></param>
        /// <param name="endVerticalOffset"></param>
        /// <param name="slopeStyle"></param>
        /// <param name="deltaZ"></param>
        /// <param name="elevation"></param>
        /// <param name="startSlopeValue"></param>
        /// <param name="endSlopeValue"></param>
        /// <param name="localDistance"></param>
        /// <param name="rangeDistance"></param>
        /// <param name="distanceToExtension"></param>
        /// <param name="cub1"></param>
        /// <param name="cub2"></param>
        /// <param name="cub3"></param>
        /// <param name="cub4"></param>
        /// <param name="pointOnForSlopeElement"></param>
        /// <param name="pointToProject"></param>
        /// <param name="slopeSign"></param>
        /// <returns></returns>
        static private double CalculateElevationMethod2(SlopeEntry stSlope, SlopeEntry endSlope,
            DeltaZEntry stVerticalOffset,
            DeltaZEntry endVerticalOffset,
            ComplexSlopeStyle slopeStyle,
            DeltaZEntry deltaZ, double elevation, double startSlopeValue,
            double endSlopeValue, double localDistance, double rangeDistance,
            double distanceToExtension, double cub1, double cub2,
            double cub3, double cub4, DPoint3d pointOnForSlopeElement, DPoint3d pointToProject, double slopeSign)
        {
            // Uses the same style formulas as CalculateElevationMethod1, with the values already
            // resolved by the caller. ReverseCircular and SuperElevation have no case here, so
            // they leave slopeValue at 0.
            double ratio = rangeDistance == 0 ? 0 : localDistance / rangeDistance;
            double slopeValue = 0;
            switch (slopeStyle)
            {
                case ComplexSlopeStyle.Constant:
                    {
                        slopeValue = startSlopeValue + ratio * (endSlopeValue - startSlopeValue);
                        break;
                    }
                case ComplexSlopeStyle.Linear:
                    {
                        slopeValue = startSlopeValue + ratio * (endSlopeValue - startSlopeValue);
                        break;
                    }
                case ComplexSlopeStyle.ReverseBiquadratic:
                    {
                        slopeValue = startSlopeValue + 2 * ratio * ratio * (endSlopeValue - startSlopeValue);
                        if (ratio > 0.5)
                        {
                            slopeValue = startSlopeValue + (endSlopeValue - startSlopeValue) -
                                2 * (endSlopeValue - startSlopeValue) * (rangeDistance - localDistance) * (rangeDistance - localDistance) /
                                (rangeDistance * rangeDistance);
                        }
                        break;
                    }
                case ComplexSlopeStyle.ReverseCubic:
                    {
                        slopeValue = startSlopeValue + ratio * ratio * (endSlopeValue - startSlopeValue) * (3 - 2 * ratio);
                        break;
                    }
                case ComplexSlopeStyle.ReverseSymmetrical:
                    {
                        slopeValue = startSlopeValue + ratio * ratio * (endSlopeValue - startSlopeValue) * (3 - 2 * ratio);
                        break;
                    }
                case ComplexSlopeStyle.Spline:
                    {
                        slopeValue = cub1 * localDistance * localDistance * localDistance +
                        cub2 * localDistance * localDistance + cub3 * localDistance + cub4;
                        break;
                    }
                case ComplexSlopeStyle.Extension:
                    {
                        if (ComparisonHelpers.PointsNearEqual(pointOnForSlopeElement, pointToProject))
                            slopeValue = 0;
                        else
                            slopeValue = slopeSign * (pointOnForSlopeElement.Z - pointToProject.Z) / pointOnForSlopeElement.DistanceXY(pointToProject);
                        break;
                    }
            }
            // Without offsets, deltaZ is always added. With offsets, deltaZ is added only for the
            // Constant style, and in that case the result below is the elevation plus deltaZ with
            // no offset added.
            if (stVerticalOffset == null)
            {
                elevation += deltaZ.Value;
            }
            else
            {
                if (slopeStyle == ComplexSlopeStyle.Constant)
                    elevation += deltaZ.Value;
            }

            double sumSlope = elevation;
            // Slope example: elevation 100, deltaZ 0.5 and slope 0.02 over distance 5 give 100.6.
            // Offsets in Linear style: deltaZ is skipped, and start 0.2 and end 0.6 at ratio 0.5
            // add 0.4, giving 100.4.
            if (slopeStyle == ComplexSlopeStyle.Spline)
                sumSlope = slopeValue;
            else if (stSlope != null || slopeStyle == ComplexSlopeStyle.Extension)
            {
                sumSlope = elevation + slopeValue * distanceToExtension;
            }
            else if (stVerticalOffset != null && slopeStyle == ComplexSlopeStyle.Constant)
            {
                sumSlope = elevation;
            }
            else
                sumSlope = elevation + slopeValue;

            return sumSlope;
        }

        /// <summary>
        /// Computes the start and end slope values and the cubic coefficients
        /// </summary>
        /// <param name="toProjectPlanDefinition"></param>
        /// <param name="stSlope"></param>
        /// <param name="endSlope"></param>
        /// <param name="stVerticalOffset"></param>
        /// <param name="endVerticalOffset"></param>
        /// <param name="m_slopeStyle"></param>
        /// <param name="startDist"></param>
        /// <param name="endDist"></param>
        /// <param name="startSlopeValue"></param>
        /// <param name="endSlopeValue"></param>
        /// <param name="cub1"></param>
        /// <param name="cub2"></param>
        /// <param name="cub3"></param>
        /// <param name="cub4"></param>
        static private void GetSlopeParameters(LinearElement toProjectPlanDefinition,
            SlopeEntry stSlope,
            SlopeEntry endSlope,
            DeltaZEntry stVerticalOffset,
            DeltaZEntry endVerticalOffset,
            OptionEntry<ComplexSlopeStyle> m_slopeStyle,
            double startDist,
            double endDist,
            out double startSlopeValue,
            out double endSlopeValue,
            out double cub1,
            out double cub2,
            out double cub3,
            out double cub4)
        {
            // All outputs start at 0, so styles that need no coefficients, and the case where
            // every entry is null, return zeros.
            cub1 = cub2 = cub3 = cub4 = 0;
            startSlopeValue = endSlopeValue = 0;
            if (m_slopeStyle.Value == ComplexSlopeStyle.Spline)
            {
                // Spline coefficients fit a cubic from the start offset and slope at local
                // distance 0 to the end offset and slope at endDist − startDist. The spline is
                // therefore evaluated in range-local distance, and all four entries are read here.
                cuban(0, stVerticalOffset.Value, stSlope.Value, endDist - startDist,
            endVerticalOffset.Value, endSlope.Value, ref cub1, ref cub2, ref cub3, ref cub4);
            }
            if (stSlope != null)
            {
                // Slope entries take precedence; offsets are used only when there is no start
                // slope.
                startSlopeValue = stSlope.Value;
                endSlopeValue = endSlope.Value;
                return;
            }
            if (stVerticalOffset != null)
            {
                startSlopeValue = stVerticalOffset.Value;
                endSlopeValue = endVerticalOffset.Value;
            }
        }

        /// <summary>
        /// Bundles the inputs of GetToProjectPointCollection. The Defined flags record whether a
        /// start or end distance entry was supplied, since the matching distance field holds 0.0
        /// otherwise.
        /// </summary>
        struct ToProjectArgs
        {
            public LinearElement ReferenceGeometry;
            public LinearEntity2dInPlan ToProjectPlanEntity;
            public LinearElement ToProjectThreeDElement;
            public bool StartDistanceDefined;
            public double StartDistance;
            public bool EndDistanceDefined;
            public double EndDistance;
            public PointSelectionOption PointSelectionOption;
            public ToProjectArgs(LinearElement referenceGeometry, LinearEntity2dInPlan toProjectPlanEntity,
                LinearElement toProjectThreeDElement,
                bool startDistanceDefined, double startDistance,
                bool endDistanceDefined, double endDistance,
                PointSelectionOption pointSelectionOption)
            {
                this.ReferenceGeometry = referenceGeometry;
                this.ToProjectPlanEntity = toProjectPlanEntity;
                this.ToProjectThreeDElement = toProjectThreeDElement;
                this.StartDistance = startDistance;
                this.EndDistance = endDistance;
                this.PointSelectionOption = pointSelectionOption;
                this.StartDistanceDefined = startDistanceDefined;
                this.EndDistanceDefined = endDistanceDefined;
            }
        }

        /// <summary>
        /// Result of GetToProjectPointCollection. It carries the clipped source points, the
        /// compound element built or borrowed for them, and whether a closed plan path was used. It
        /// also carries the plan and profile definitions onto which the segment routine projects
        /// range limits.
        /// </summary>
        struct ToProjectDescriptor
        {
            public LinearPointCollection PointCollection;
            public CompoundElement CompoundElement;
            public bool ClosedRef;
            public LinearElement PlanDefinition;
            public ProfileElement ProfileDefinition;
        }

        /// <summary>
        /// Returns the point collection of the element to project
        /// </summary>
        /// <param name="args"></param>
        /// <param name="adjustedStartDistance"></param>
        /// <param name="adjustedEndDistance"></param>
        /// <returns></returns>
        static ToProjectDescriptor GetToProjectPointCollection(ToProjectArgs args,
            out double adjustedStartDistance, out double adjustedEndDistance)
        {
            LinearEntity2dInPlan toProjectPlanEntity = args.ToProjectPlanEntity;
            LinearElement toProjectThreeDElement = args.ToProjectThreeDElement;
            double startDistance = args.StartDistance;
            double endDistance = args.EndDistance;
            PointSelectionOption pointSelectionOption = args.PointSelectionOption;
            ToProjectDescriptor result = new ToProjectDescriptor();
            result.CompoundElement = null;
            LinearElement toProjectGeometry = null;
            bool toProjectThreeDElementIsElement = false;
            bool toProjectThreeDElementIsElementInTwoD = false;

            // Source selection works as follows. A 3d element with no plan entity is used as is,
            // and one whose ends match the plan geometry's ends is replaced by the plan geometry.
            // One that differs is used as is and flagged for the compound path when the plan
            // entity has an active compound element. A linear complex is used as is, and with no
            // 3d element the plan geometry is used.
            if (toProjectThreeDElement != null)
            {
                if (!(toProjectThreeDElement is ILinearComplex))
                {
                    if (toProjectPlanEntity == null)
                    {
                        toProjectGeometry = toProjectThreeDElement;
                        toProjectThreeDElementIsElement = true;
                    }
                    else if (ComparisonHelpers.PointsNearEqual(toProjectPlanEntity.PlanGeometry.StartPoint.Coordinates,
                    toProjectThreeDElement.StartPoint.Coordinates) && ComparisonHelpers.PointsNearEqual(toProjectPlanEntity.PlanGeometry.EndPoint.Coordinates,
                    toProjectThreeDElement.EndPoint.Coordinates))
                    {
                        toProjectGeometry = toProjectPlanEntity.PlanGeometry;
                    }
                    else
                    {
                        toProjectThreeDElementIsElementInTwoD = toProjectPlanEntity.ActiveCompoundElement != null;
                        toProjectGeometry = toProjectThreeDElement;
                        toProjectThreeDElementIsElement = true;
                    }
                }
                else
                {
                    toProjectGeometry = toProjectThreeDElement;
                    toProjectThreeDElementIsElement = true;
                }
            }
            else
            {
                toProjectGeometry = toProjectPlanEntity.PlanGeometry;
            }

            //choose the input linear stream
            LinearPointCollection streamPointCol = null;

            // This flag decides between element-based points and the plan entity's own point
            // stream below.
            if (toProjectThreeDElementIsElement)
            {

                if (toProjectThreeDElementIsElementInTwoD)
                {
                    CompoundElement compoundElement = toProjectPlanEntity.ActiveCompoundElement;
                    // The compound element is rebuilt to cover only its profile's X range,
                    // starting at 0. A profile from X 20 to 80 gives a plan part from 20 to 80 and
                    // a profile from 0 to 60.
                    LinearElement define1 = compoundElement.PlanDefinition.GetPartialByDistances(
                        compoundElement.ProfileDefinition.StartPoint.Coordinates.X,
                        compoundElement.ProfileDefinition.EndPoint.Coordinates.X);

                    ProfileElement define2 = compoundElement.ProfileDefinition.GetShiftedProfileAlongX(
                        -compoundElement.ProfileDefinition.StartPoint.Coordinates.X);

                    CompoundElement shiftedCompoundElement = new CompoundElement(define1, define2);
                    streamPointCol = shiftedCompoundElement.GetLinearPointCollectionBySelection(pointSelectionOption, Helpers.DefaultLinearStroking,
                        Helpers.DefaultCurveStroking, Helpers.DefaultCurveStroking, Helpers.DefaultPointToPointTolerance);
                    result.CompoundElement = shiftedCompoundElement;
                    result.PlanDefinition = result.CompoundElement?.PlanDefinition;
                    result.ProfileDefinition = result.CompoundElement?.ProfileDefinition;
                }
                else
                {
                    // Other elements are stroked as line strings. A non-LineString3d is rebuilt
                    // from the stroked vertices so that plan and profile definitions can still be
                    // read from it.
                    streamPointCol = toProjectGeometry.GetLinearPointCollectionFromLineString(Helpers.DefaultPointToPointTolerance);
                    LineString3d lineString3d = toProjectGeometry as LineString3d;
                    if (lineString3d == null)
                    {
                        lineString3d = LineString3d.Create1(streamPointCol.GetVertices());
                    }
                    result.PlanDefinition = lineString3d?.PlanDefinition;
                    result.ProfileDefinition = lineString3d?.ProfileDefinition;
                }
            }
            else
            {
                // Plan path: the active compound element supplies the plan and profile
                // definitions. Without one, only the base geometry is used and ProfileDefinition
                // stays null.
                result.CompoundElement = toProjectPlanEntity.ActiveCompoundElement;
                if (result.CompoundElement != null)
                {
                    result.PlanDefinition = result.CompoundElement.PlanDefinition;
                    result.ProfileDefinition = result.CompoundElement.ProfileDefinition;
                }
                else
                {
                    result.PlanDefinition = toProjectPlanEntity.BaseGeometry;
                }

                //check if the element is closed. If closed, we use a inputstream different from the current active rpis
                bool startPntTotalyDefined = true;
                // The closed-geometry stream is used only when the requested start and end are
                // unset or match the plan element's ends. A partial range uses the active point
                // collection instead.
                if (args.StartDistanceDefined && !ComparisonHelpers.DistancesNearEqual(startDistance, result.PlanDefinition.StartPoint.DistanceAlong))
                {
                    startPntTotalyDefined = false;
                }
                if (startPntTotalyDefined && args.EndDistanceDefined && !ComparisonHelpers.DistancesNearEqual(endDistance, result.PlanDefinition.EndPoint.DistanceAlong))
                {
                    startPntTotalyDefined = false;
                }
                if (startPntTotalyDefined)
                {
                    // A closed element, or a full-circle arc with a sweep of 2π in either
                    // direction, is stroked afresh and flagged ClosedRef. That flag makes
                    // CalculateElevationMethod1 use each point's own Z.
                    if (toProjectGeometry.IsClosed ||
                        (toProjectGeometry is CircularArc && ComparisonHelpers.DirectionNearEqual(Math.Abs((toProjectGeometry as CircularArc).SweepAngle), 2 * Math.PI)))
                    {
                        //getting wrong slope value incase of circles wiith chord option
                        streamPointCol = toProjectGeometry.GetLinearPointCollectionBySelection(
                        pointSelectionOption, Helpers.DefaultLinearStroking,
                        Helpers.DefaultCurveStroking, Helpers.DefaultCurveStroking, Helpers.DefaultPointToPointTolerance);
                        result.ClosedRef = true;
                    }
                    else
                    {
                        streamPointCol = toProjectPlanEntity.ActiveLinearPointCollection;
                    }
                }
                else
                {
                    streamPointCol = toProjectPlanEntity.ActiveLinearPointCollection;
                }
                // Falls back to stroking the geometry when the plan entity has no active point
                // collection.
                if (streamPointCol == null)
                {
                    streamPointCol = toProjectGeometry.GetLinearPointCollectionBySelection(
                   pointSelectionOption, Helpers.DefaultLinearStroking,
                   Helpers.DefaultCurveStroking, Helpers.DefaultCurveStroking, Helpers.DefaultPointToPointTolerance);
                }
            }

            //for seperate element, we need to adjust the ActiveCompoundElement.BasGeometry (consider start Dist != 0 and end dist != length)
            if (streamPointCol != null)
            {
                double thisStartDist = 0;
                // The default clip is the whole parameter range. A defined end replaces it with
                // the parameter of an inserted point.
                double thisEndDist = streamPointCol.LinearElement.ParameterDifference;

                if (args.StartDistanceDefined)
                {
                    // Distances are given on the plan entity. When points come from a separate 3d
                    // element, each distance is mapped by taking the plan point and projecting it
                    // perpendicularly onto that element.
                    if (toProjectThreeDElementIsElement && toProjectPlanEntity != null)
                    {

                        LinearPoint tempPoint = toProjectPlanEntity.BaseGeometry.GetPointAtDistanceOffset(startDistance, 0);
                        startDistance = streamPointCol.LinearElement.ProjectPointOnPerpendicular(tempPoint.Coordinates).DistanceAlong;
                    }
                    LinearPoint pt = streamPointCol.LinearElement.GetPointAtDistanceOffset(startDistance, 0);
                    // Inserts the boundary point so the collection has a vertex at the clip
                    // position, and records its parameter for SetRangeByParam.
                    streamPointCol.InsertPoint(pt.Coordinates, true);
                    thisStartDist = pt.Parameter;
                }
                if (args.EndDistanceDefined)
                {
                    if (toProjectThreeDElementIsElement && toProjectPlanEntity != null)
                    {

                        LinearPoint tempPoint = toProjectPlanEntity.BaseGeometry.GetPointAtDistanceOffset(endDistance, 0);
                        endDistance = streamPointCol.LinearElement.ProjectPointOnPerpendicular(tempPoint.Coordinates).DistanceAlong;
                    }
                    LinearPoint pt = streamPointCol.LinearElement.GetPointAtDistanceOffset(endDistance, 0);
                    streamPointCol.InsertPoint(pt.Coordinates, true);
                    thisEndDist = pt.Parameter;
                }

                streamPointCol.SetRangeByParam(thisStartDist, thisEndDist);
                LinearPointCollection onThisPointCollection = null;
                // Point selection options other than UseSelfAndInterpolated and UseSelfOnly are
                // replaced by the element's own vertices. A result with fewer than two points is
                // reported as null, which makes the segment routine return no profile.
                if (!(pointSelectionOption == PointSelectionOption.UseSelfAndInterpolated
                 || pointSelectionOption == PointSelectionOption.UseSelfOnly))
                {
                    onThisPointCollection = streamPointCol.LinearElement.GetLinearPointCollectionBySelection(PointSelectionOption.UseSelfOnly, 0, 0,
                        0, Helpers.DefaultPointToPointTolerance);
                }
                else
                    onThisPointCollection = streamPointCol;
                if (onThisPointCollection.Count < 2)
                    onThisPointCollection = null;
                result.PointCollection = onThisPointCollection;
            }
            // The possibly remapped distances go back to the caller, which uses the start
            // difference to realign range lookups.
            adjustedStartDistance = startDistance;
            adjustedEndDistance = endDistance;
            return result;
        }

        /// <summary>
        /// Returns the point collection on the reference geometry limited to the projection range
        /// </summary>
        /// <param name="referenceGeometry"></param>
        /// <param name="pntsToProject"></param>
        /// <param name="pointSelectionOption"></param>
        /// <param name="removePointOutOfprojectionRange"></param>
        /// <returns></returns>
        static private LinearPointCollection GetOnThisPointCollection(LinearElement referenceGeometry,
            LinearPointCollection pntsToProject, PointSelectionOption pointSelectionOption,
            bool removePointOutOfprojectionRange)
        {
            // Reference points start from the chosen selection, and the boundary intersections
            // found below are added to them.
            LinearPointCollection thisPointCol = referenceGeometry.
            GetLinearPointCollectionBySelection(pointSelectionOption, Helpers.DefaultLinearStroking,
            Helpers.DefaultCurveStroking, Helpers.DefaultCurveStroking, Helpers.DefaultPointToPointTolerance);

            LinearPoint startPoint = referenceGeometry.StartPoint;
            LinearPoint endPoint = referenceGeometry.EndPoint;
            LinearElement toProjectElement = pntsToProject.LinearElement;
            LinearPoint pointToHorFirst = pntsToProject[0];
            LinearPoint pointToHorLast = pntsToProject[pntsToProject.Count - 1];
            // A zero-length source or reference, with ends within tolerance, skips the boundary
            // search and returns the unclipped points.
            bool isZeroLength =
                ComparisonHelpers.PointsNearEqual(pointToHorFirst.Coordinates, pointToHorLast.Coordinates)
                || ComparisonHelpers.PointsNearEqual(startPoint.Coordinates, endPoint.Coordinates);
            if (!isZeroLength)
            {
                //force indersection I1, I2
                double intersectionParamOnThisElementToProjectTo = double.PositiveInfinity;
                double intersectionParamOnThisElementToProjectFrom = double.NegativeInfinity;
                // Lines perpendicular to the tangent at the first and last source points mark
                // where the projection starts and ends on the reference.
                Line lineToProjectFrom = Line.Create4(pointToHorFirst.Coordinates, pointToHorFirst.TangentDirection + Math.PI / 2);
                Line lineToProjectTo = Line.Create4(pointToHorLast.Coordinates, pointToHorLast.TangentDirection + Math.PI / 2);
                LinearIntersectionCollection intersections1 = lineToProjectFrom.Intersect(referenceGeometry);
                intersections1.SortAlongElement1();

                for (int ii = 0; ii < intersections1.Count; ii++)
                {
                    LinearIntersection inter = intersections1[ii];
                    // An intersection counts only if it projects back to the same distance along
                    // the source, which rejects hits from another part of a curving source. The
                    // first accepted hit in sorted order is inserted and its parameter kept.
                    LinearPoint pointOnThisPrj = toProjectElement.ProjectPointOnPerpendicular(inter.PointOn2.Coordinates);

                    if (ComparisonHelpers.DistancesNearEqual(pointToHorFirst.DistanceAlong, pointOnThisPrj.DistanceAlong))
                    {
                        thisPointCol.InsertPoint(inter.PointOn2.Coordinates, true);
                        intersectionParamOnThisElementToProjectTo = Math.Min(intersectionParamOnThisElementToProjectTo, inter.PointOn2.Parameter);
                        break;
                    }
                }
                LinearIntersectionCollection intersections2 = lineToProjectTo.Intersect(referenceGeometry);
                intersections2.SortAlongElement1();
                for (int ii = 0; ii < intersections2.Count; ii++)
                {
                    LinearIntersection inter = intersections2[ii];
                    LinearPoint pointOnThisPrj = toProjectElement.ProjectPointOnPerpendicular(inter.PointOn2.Coordinates);
                    if (ComparisonHelpers.DistancesNearEqual(pointToHorLast.DistanceAlong, pointOnThisPrj.DistanceAlong))
                    {
                        thisPointCol.InsertPoint(inter.PointOn2.Coordinates, true);
                        intersectionParamOnThisElementToProjectFrom = Math.Max(intersectionParamOnThisElementToProjectFrom, inter.PointOn2.Parameter);
                        break;
                    }
                }

                // With exactly one boundary missing, the missing reference end is inferred from
                // the projection of the reference's end onto the source. If that point lies past
                // the source's extension, the extension's sign picks start or end; otherwise the
                // tangent directions decide.
                if (removePointOutOfprojectionRange)
                {
                    if (double.IsPositiveInfinity(intersectionParamOnThisElementToProjectTo) &&
                        !double.IsNegativeInfinity(intersectionParamOnThisElementToProjectFrom))
                    {
                        LinearPoint sp = pntsToProject.LinearElement.ProjectPointOnPerpendicular(referenceGeometry.StartPoint.Coordinates);
                        if (sp.IsOnExtension)
                        {
                            intersectionParamOnThisElementToProjectTo = sp.DistanceOnExtension < 0 ? referenceGeometry.StartPoint.Parameter : referenceGeometry.EndPoint.Parameter;
                        }
                        else if (sp.TangentVector.DotProduct(referenceGeometry.StartPoint.TangentVector) > 0)
                        {
                            intersectionParamOnThisElementToProjectTo = referenceGeometry.StartPoint.Parameter;
                        }
                        else
                        {
                            intersectionParamOnThisElementToProjectTo = referenceGeometry.EndPoint.Parameter;
                        }
                    }

                    if (double.IsNegativeInfinity(intersectionParamOnThisElementToProjectFrom) &&
                        !double.IsPositiveInfinity(intersectionParamOnThisElementToProjectTo))
                    {
                        LinearPoint ep = pntsToProject.LinearElement.ProjectPointOnPerpendicular(referenceGeometry.EndPoint.Coordinates);
                        if (ep.IsOnExtension)
                        {
                            intersectionParamOnThisElementToProjectFrom = ep.DistanceOnExtension < 0 ? referenceGeometry.StartPoint.Parameter : referenceGeometry.EndPoint.Parameter;
                        }
                        else if (ep.TangentVector.DotProduct(referenceGeometry.EndPoint.TangentVector) > 0)
                        {
                            intersectionParamOnThisElementToProjectFrom = referenceGeometry.EndPoint.Parameter;
                        }
                        else
                        {
                            intersectionParamOnThisElementToProjectFrom = referenceGeometry.StartPoint.Parameter;
                        }
                    }

                    // The range is set only when both boundaries are known, lower parameter first,
                    // so the clip does not depend on the source's direction.
                    if (intersectionParamOnThisElementToProjectTo != double.PositiveInfinity && !double.IsNegativeInfinity(intersectionParamOnThisElementToProjectFrom))
                        thisPointCol.SetRangeByParam(intersectionParamOnThisElementToProjectTo > intersectionParamOnThisElementToProjectFrom ?
                            intersectionParamOnThisElementToProjectFrom : intersectionParamOnThisElementToProjectTo,
                            intersectionParamOnThisElementToProjectTo < intersectionParamOnThisElementToProjectFrom ?
                            intersectionParamOnThisElementToProjectFrom : intersectionParamOnThisElementToProjectTo);
                }
            }
            return thisPointCol;
        }

        /// <summary>
        /// Get the slope evaluation parameters
        /// </summary>
        /// <param name="method"></param>
        /// <returns></returns>
        private SlopeEvaluationArgs GetEvaluationParameters(SlopeCalculationMethod method)
        {
            // Snapshots the rule's resolved state at call time. Getters with variable entity
            // precedence, such as StartSlope and SlopeStyle, are evaluated here once.
            return new SlopeEvaluationArgs()
            {

                StartDistance = EffectiveStartDistance,
                EndDistance = EffectiveEndDistance,
                ToProjectReferenceLinearEntity3dParentLinearEntity2dInPlan = ToProjectReferenceLinearEntity3dParentLinearEntity2dInPlan,
                ThreedGeometry = ToProjectReferenceLinearEntity3dBaseGeometry,
                PointSelectionOption = ElementPointSelectionOption.Value,
                Method = method,
                ForSlopeLinearEntity3d = ForSlopeLinearEntity3d,
                ForSlopeLinearEntity3dParentLinearEntity2dInPlan = ForSlopeLinearEntity3dParentLinearEntity2dInPlan,
                NeedsCutting = IsNeedsCutting,
                StartDefintionMethod = StartDistanceMethod.Value,
                EnddefinitionMethod = EndDistanceMethod.Value,
                StartSlope = StartSlope,
                EndSlope = EndSlope,
                StartVerticalOffset = StartVerticalOffset,
                EndVerticalOffset = EndVerticalOffset,
                SlopeStyle = SlopeStyle,
                VariableSlopeDefinitionEntity = VariableSlopeDefinitionEntity,
                DeltaZ = DeltaZ,
                ReferenceLinearEntity2d = ReferenceLinearEntity2d,
                ProfileAdjustment = ProfileAdjustmentOption.Value,
                SlopeDefinedForTarget = IsSlopeDefinedForTarget.Value
            };
        }

        /// <summary>
        /// Returns the index of the variable slope range containing the given distance, or -1
        /// </summary>
        /// <param name="variableSlopeDefinitionEntity"></param>
        /// <param name="distanceOnToProject"></param>
        /// <returns></returns>
        private static int GetDistanceAlongEntityIndex(VariableSlopeDefinitionEntity variableSlopeDefinitionEntity,
            double distanceOnToProject)
        {
            // Ranges are scanned in order and the first one containing the distance wins, so a
            // shared boundary belongs to the earlier range. Start and end are swapped when
            // reversed, so 50 to 20 is treated as 20 to 50.
            int entryCount = variableSlopeDefinitionEntity.VariableSlopeEntryCount;
            for (int i = 0; i < entryCount; i++)
            {
                DistanceAlongSlopeEntity distAlongEntity = variableSlopeDefinitionEntity.GetDistanceAlongSlopeEntity(i);
                DistanceAlongEntry startAlong = distAlongEntity.ReferenceStartDistanceAlongEntry;
                DistanceAlongEntry endAlong = distAlongEntity.ReferenceEndDistanceAlongEntry;

                // endAlong < startAlong for reverted geometries! Also pay attention to paramter range for chained like and line in plan!!
                double rangeStart = startAlong.Value > endAlong.Value ? endAlong.Value : startAlong.Value;
                double rangeEnd = startAlong.Value > endAlong.Value ? startAlong.Value : endAlong.Value;
                if (ComparisonHelpers.DistancesNearEqual(distanceOnToProject, rangeStart) ||
                    ((distanceOnToProject > rangeStart) && ((distanceOnToProject < rangeEnd)
                    || (ComparisonHelpers.DistancesNearEqual(distanceOnToProject, rangeEnd)))))
                    return i;
            }
            return -1;
        }

        /// <summary>
        /// Returns the start and end distances of the point collection on its element
        /// </summary>
        /// <param name="thisPointCol"></param>
        /// <param name="startDistanceOnThisElement"></param>
        /// <param name="endDistanceOnThisElement"></param>
        private static void GetStartEndDistanceOnElement(LinearPointCollection thisPointCol,
            out double startDistanceOnThisElement, out double endDistanceOnThisElement)
        {
            // Reports where the first and last points of a segment's collection lie on its
            // element, relative to the first point's distance. When the middle point does not lie
            // between them, the ends are taken as swapped. One end is then reset to 0 or to the
            // element length, depending on which point touches the element start.
            var thisGeometry = thisPointCol.LinearElement;
            double distance = thisPointCol[0].DistanceAlong;
            var point = thisPointCol[0].Coordinates;
            var point2 = thisPointCol[thisPointCol.Count - 1].Coordinates;
            startDistanceOnThisElement = DistanceXYZ.GetDistanceXY(thisGeometry.ProjectPointOnPerpendicular(point).DistanceAlong, distance);
            endDistanceOnThisElement = DistanceXYZ.GetDistanceXY(thisGeometry.ProjectPointOnPerpendicular(point2).DistanceAlong, distance);

            //The range was probably wrong-way around - a valid limitation of CLR order since we want 
            //to maintain (compode)element order! When this happens, the projection of a point along 
            //the selection may give a smaller distance than the one on the start...  so we need a solution...              
            if (thisPointCol.Count < 3)
                return;

            double midDist = DistanceXYZ.GetDistanceXY(thisGeometry.ProjectPointOnPerpendicular(
                thisPointCol[thisPointCol.Count / 2].Coordinates).DistanceAlong, distance);
            // comparison works if this geometry is reverted or not
            if (startDistanceOnThisElement < midDist && midDist < endDistanceOnThisElement)
                return;
            if (endDistanceOnThisElement < midDist && midDist < startDistanceOnThisElement)
                return;

            //distance from reference points to ends of path: this is single element with multipoint projection - 
            //reset begin or end as ends are swapped!!!
            if (startDistanceOnThisElement != 0)
            {
                if (thisGeometry.StartPoint.Coordinates.DistanceXY(point) < Helpers.DefaultPointToPointTolerance
 &&
                    startDistanceOnThisElement == endDistanceOnThisElement)
                {
                    startDistanceOnThisElement = 0;
                    return;
                }
            }
            if (endDistanceOnThisElement != thisGeometry.Length)
            {
                if (thisGeometry.StartPoint.Coordinates.DistanceXY(point2) < Helpers.DefaultPointToPointTolerance
                    && endDistanceOnThisElement == startDistanceOnThisElement)
                {
                    endDistanceOnThisElement = thisGeometry.Length;
                    return;
                }
            }
            if (thisGeometry.StartPoint.Coordinates.DistanceXY(point) < Helpers.DefaultPointToPointTolerance && startDistanceOnThisElement > endDistanceOnThisElement)
            {
                startDistanceOnThisElement = 0;
                return;
            }
            if (thisGeometry.StartPoint.Coordinates.DistanceXY(point2) < Helpers.DefaultPointToPointTolerance && endDistanceOnThisElement > startDistanceOnThisElement)
            {
                endDistanceOnThisElement = 0;
                return;
            }
            if (thisGeometry.StartPoint.Coordinates.DistanceXY(point) < Helpers.DefaultPointToPointTolerance && startDistanceOnThisElement < endDistanceOnThisElement)
            {
                startDistanceOnThisElement = thisGeometry.Length;
                return;
            }
            if (thisGeometry.StartPoint.Coordinates.DistanceXY(point2) < Helpers.DefaultPointToPointTolerance && endDistanceOnThisElement < startDistanceOnThisElement)
            {
                endDistanceOnThisElement = thisGeometry.Length;
                return;
            }
        }

        /// <summary>
        /// Constructs the target profile segment by segment using the slope evaluation arguments
        /// </summary>
        /// <param name="args"></param>
        /// <returns></returns>
        static internal ProfileElement ConstructSingleTargetVariableSlopeMethodBySegments(SlopeEvaluationArgs args)
        {
            // Every input comes from the args snapshot, which lets the method stay static and work
            // on any rule's values.
            LinearElement referenceElement = args.ReferenceElement;
            DistanceAlongEntry startDistanceAlong = args.StartDistance;
            DistanceAlongEntry endDistanceAlong = args.EndDistance;
            LinearEntity2dInPlan toProjectPlanEntity = args.ToProjectReferenceLinearEntity3dParentLinearEntity2dInPlan;
            LinearElement toProjectThreeDElement = args.ThreedGeometry;
            PointSelectionOption pointSelectionOption = args.PointSelectionOption;
            SlopeCalculationMethod method = args.Method;
            LinearEntity3d forSlopeLinearEntity3d = args.ForSlopeLinearEntity3d;
            LinearEntity2dInPlan forSlopeLinearEntity3dParentLinearEntity2dInPlan = args.ForSlopeLinearEntity3dParentLinearEntity2dInPlan;
            DistanceDefinitionMethod startDefintionMethod = args.StartDefintionMethod;
            DistanceDefinitionMethod enddefinitionMethod = args.EnddefinitionMethod;
            SlopeEntry startSlope = args.StartSlope;
            SlopeEntry endSlope = args.EndSlope;
            DeltaZEntry startVerticalOffset = args.StartVerticalOffset;
            DeltaZEntry endVerticalOffset = args.EndVerticalOffset;
            OptionEntry<ComplexSlopeStyle> slopeStyle = args.SlopeStyle;
            VariableSlopeDefinitionEntity variableSlopeDefinitionEntity = args.VariableSlopeDefinitionEntity;
            DeltaZEntry deltaZ = args.DeltaZ;
            LinearEntity2d referenceLinearEntity2d = args.ReferenceLinearEntity2d;
            ProfileAdjustment profileAdjustment = args.ProfileAdjustment;
            bool slopeDefinedForTarget = args.SlopeDefinedForTarget;

            double newStartDis, newEndDis;
            // Clips the source to the requested distances; an absent distance entry is passed as
            // undefined with 0.0.
            ToProjectDescriptor targetCrvDesc = GetToProjectPointCollection(new ToProjectArgs(referenceElement, toProjectPlanEntity, toProjectThreeDElement,
                (startDistanceAlong != null), (startDistanceAlong == null) ? 0.0 : startDistanceAlong.Value, (endDistanceAlong != null), (endDistanceAlong == null) ? 0.0 : endDistanceAlong.Value,
                pointSelectionOption), out newStartDis, out newEndDis);
            LinearPointCollection targetCrvStrPts = targetCrvDesc.PointCollection;
            if (targetCrvStrPts == null)
                return null;
            // This is the difference between the requested start and the start after remapping
            // onto a separate 3d element. Requested 120 and remapped 118.5 give 1.5, which is
            // added to each point's distance so variable ranges are looked up in the requested
            // frame.
            double adjustOffset = (startDistanceAlong == null) ? 0 : startDistanceAlong.Value - newStartDis;

            bool closedRef = targetCrvDesc.ClosedRef;
            CompoundElement targetCompoundElement = targetCrvDesc.CompoundElement;
            LinearElement define = targetCrvDesc.PlanDefinition;
            ProfileElement define1 = targetCrvDesc.ProfileDefinition;

            LinearPointProjectionBySegmentsResult projResult = null;
            LinearElement toProjectPlanGeometry = null;
            ProfileElement toProjectProfile = null;
            LinearPointCollection onThisPointCollection;
            // A for-slope entity must yield both plan and profile definitions. These come from its
            // plan parent's compound element or, when the entity is valid, from its single
            // profiled base geometry; otherwise no profile is built.
            if (forSlopeLinearEntity3d != null)
            {
                if (forSlopeLinearEntity3dParentLinearEntity2dInPlan != null && forSlopeLinearEntity3dParentLinearEntity2dInPlan.ActiveCompoundElement != null)
                {
                    toProjectPlanGeometry = forSlopeLinearEntity3dParentLinearEntity2dInPlan.ActiveCompoundElement.PlanDefinition;
                    toProjectProfile = forSlopeLinearEntity3dParentLinearEntity2dInPlan.ActiveCompoundElement.ProfileDefinition;
                }
                else if (forSlopeLinearEntity3d.State == State.Valid)
                {
                    ProfiledElement profilData = Helpers.GetSingleLinearElementFromComplex(forSlopeLinearEntity3d?.BaseGeometry)?.GetAsProfiledElement();
                    if (profilData != null)
                    {
                        toProjectPlanGeometry = profilData.PlanDefinition;
                        toProjectProfile = profilData.ProfileDefinition;
                    }
                }
                if (toProjectPlanGeometry == null || toProjectProfile == null)
                    return null;
            }
            //Adjust the endDistanceDefinement
            if (variableSlopeDefinitionEntity != null)
            {
                int entryCoun = variableSlopeDefinitionEntity.VariableSlopeEntryCount;
                // With plan-geometry end definition, the last range is stretched to the plan base
                // length. This writes into the shared variable entity itself.
                if (entryCoun > 0 && enddefinitionMethod == DistanceDefinitionMethod.UsingPlanGeometry)
                {
                    variableSlopeDefinitionEntity.GetDistanceAlongSlopeEntity(entryCoun - 1).ReferenceEndDistanceAlongEntry.Value = toProjectPlanEntity.BaseGeometry.Length;
                }

                for (int i = 0; i < entryCoun; i++)
                {
                    DistanceAlongSlopeEntity distAlongEntity = variableSlopeDefinitionEntity.GetDistanceAlongSlopeEntity(i);
                    DistanceAlongEntry startAlong = distAlongEntity.ReferenceStartDistanceAlongEntry;
                    DistanceAlongEntry endAlong = distAlongEntity.ReferenceEndDistanceAlongEntry;
                    double rangeStart = startAlong.Value > endAlong.Value ? endAlong.Value : startAlong.Value;
                    double rangeEnd = startAlong.Value > endAlong.Value ? startAlong.Value : endAlong.Value;

                    //adjust distance to reference
                    DPoint3d startAlongPt = toProjectPlanEntity.BaseGeometry.GetPointAtDistanceOffset(rangeStart, 0).Coordinates;
                    LinearPoint startAlongLinPnt = define.ProjectPointOnPerpendicular(startAlongPt);
                    startAlongPt.Z = define1.GetYAtX(define1.GetChordDistanceFromParameter(startAlongLinPnt.Parameter));
                    DPoint3d endAlongPt = toProjectPlanEntity.BaseGeometry.GetPointAtDistanceOffset(rangeEnd, 0).Coordinates;
                    LinearPoint endAlongLinPnt = define.ProjectPointOnPerpendicular(endAlongPt);
                    endAlongPt.Z = define1.GetYAtX(define1.GetChordDistanceFromParameter(endAlongLinPnt.Parameter));

                    // reference for slope must conduct chording
                    targetCrvStrPts.InsertPoint(startAlongPt);
                    targetCrvStrPts.InsertPoint(endAlongPt);
                }
            }

            if (targetCrvStrPts == null || targetCrvStrPts.Count < 2)
                return null;

            LinearElement referenceLinearElement = referenceElement;

            if (referenceLinearElement == null)
                return null;

            // Reference points are clipped to the projection range unless slopes are defined for
            // the target.
            onThisPointCollection = GetOnThisPointCollection(referenceLinearElement, targetCrvStrPts,
            pointSelectionOption, (!slopeDefinedForTarget));
            projResult = onThisPointCollection.ProjectBySegments(
                targetCrvStrPts, ComparisonHelpers.DISTANCE_TOLERANCE);

            if (projResult == null)
                return null;

            // ProjectBySegments returns parallel per-segment arrays; no segments means no profile.
            if (projResult.SegmentPointsOnThisArray.Length == 0)
                return null;

            // startDis and endDis come from the remapped distances, but rangeDist uses the
            // requested entries when present. Requested 10 and 110 give a range of 100.
            double startDis = GetStartDistance(startDefintionMethod, define, newStartDis);
            double endDis = GetEndDistance(enddefinitionMethod, define, newEndDis);
            double rangeDist = Math.Abs(((endDistanceAlong != null) ? GetEndDistance(enddefinitionMethod, define, endDistanceAlong.Value) : endDis) - ((startDistanceAlong != null) ? GetStartDistance(startDefintionMethod, define, startDistanceAlong.Value) : startDis));
            // Length of the reference points actually kept; it is the ratio base when slopes are
            // defined for the target.
            double onThisRangeLength = Math.Abs(onThisPointCollection[onThisPointCollection.Count - 1].DistanceAlong - onThisPointCollection[0].DistanceAlong);
            double startSlopeValue = 0, endSlopeValue = 0, cub1 = 0, cub2 = 0, cub3 = 0, cub4 = 0;
            // Method1 resolves values per range inside CalculateElevationMethod1, so the rule-wide
            // values are computed only for other methods.
            if (method != SlopeCalculationMethod.Method1)
            {
                GetSlopeParameters(define, startSlope, endSlope, startVerticalOffset, endVerticalOffset,
                   slopeStyle, startDis, endDis, out startSlopeValue, out endSlopeValue, out cub1, out cub2, out cub3, out cub4);
            }

            int count = projResult.SegmentPointsOnThisArray.Length;
            if (count == 0)
                return null;

            List<ProfileElement> resProfElements = new List<ProfileElement>();
            for (int j = 0; j < count; j++)
            {
                bool isReverse = projResult.IsReverseArrayAP[j];

                LinearPointCollection pointOnProjectedCol = projResult.SegmentPointsOnProjectedArray[j];
                if (pointOnProjectedCol == null)
                    continue;
                LinearPointCollection pointOnThisCol = projResult.SegmentPointsOnThisArray[j];
                if (pointOnThisCol == null)
                    continue;
                // Segments whose two point collections are missing or differ in size are skipped,
                // since points are paired by index.
                if (pointOnProjectedCol.Count != pointOnThisCol.Count)
                    continue;

                double startDistanceOnThisElement, endDistanceOnThisElement;
                GetStartEndDistanceOnElement(pointOnThisCol,
                    out startDistanceOnThisElement, out endDistanceOnThisElement);
                // The smaller of the two end distances is where this segment starts; the finished
                // segment profile is shifted along X by it.
                double offsetStartDistance = endDistanceOnThisElement < startDistanceOnThisElement ? endDistanceOnThisElement : startDistanceOnThisElement;

                if (targetCompoundElement != null)
                    targetCompoundElement.SetPointsZ(pointOnProjectedCol);
                // Both ends are then offset by the first point's distance along, which makes the
                // distance computed below relative to the segment's own start.
                startDistanceOnThisElement += pointOnThisCol[0].DistanceAlong;
                endDistanceOnThisElement += pointOnThisCol[0].DistanceAlong;

                int idxPointOnThis = 0;
                double localDistanece = 0;
                double thisRangeDistance = pointOnThisCol.LinearElement.ParameterDifference;
                List<int> av = new List<int>(pointOnThisCol.Count);
                // Each projected source point is paired with a target point, indexed from the end
                // when the segment is reversed.
                for (int i = 0; i < pointOnProjectedCol.Count; ++i)
                {
                    LinearPoint pointOnProjected = pointOnProjectedCol[i];
                    idxPointOnThis = i;
                    if (isReverse)
                        idxPointOnThis = pointOnThisCol.Count - i - 1;
                    LinearPoint pointToProject = pointOnThisCol[idxPointOnThis];

                    DPoint3d otherPt = pointToProject.Coordinates;
                    DPoint3d prjPt = pointOnProjected.Coordinates;

                    double distanceXY = pointOnProjected.Coordinates.DistanceXY(otherPt);
                    // The base elevation comes from the compound element's stamped Z when one
                    // exists, otherwise from the source points at the projected parameter.
                    double elevValue = targetCompoundElement != null ? pointOnProjected.Coordinates.Z : targetCrvStrPts.GetZAtParameter(pointOnProjected.Parameter);
                    prjPt.Z = elevValue;

                    DPoint3d start = new DPoint3d(0, 0, 0);
                    double slopeSign = 1;

                    // With a for-slope entity, the slope origin is where the line from the
                    // projected point to the target point meets the for-slope plan geometry, with
                    // Z taken from its profile.
                    if (forSlopeLinearEntity3d != null)
                    {
                        Line vertLine = Line.Create8(pointOnProjected.Coordinates, pointToProject.Coordinates, ComparisonHelpers.POINT_TOLERANCE);
                        if (vertLine == null)
                        {
                            start = pointOnProjected.Coordinates;
                        }
                        else
                        {
                            LinearIntersectionCollection intersectionCol = toProjectPlanGeometry.Intersect(vertLine);
                            if (intersectionCol.Count > 0)
                            {
                                LinearPoint intersectionPoint = intersectionCol[0].PointOn1;
                                double elevOnProjected = toProjectProfile.GetYAtX(intersectionPoint.DistanceAlong);
                                start = intersectionPoint.Coordinates;
                                start.Z = elevOnProjected;
                            }
                            else
                            {
                                // When there is no direct hit, the line is lengthened by 1000000
                                // at each end and the hit nearest the projected point is used. The
                                // target's own intersections with the new line are then counted,
                                // ignoring repeats at the same distance.
                                vertLine = (Line)vertLine.ExtendOrTrimBegin(1000000);
                                vertLine = (Line)vertLine.ExtendOrTrimEnd(1000000);
                                intersectionCol = toProjectPlanGeometry.Intersect(vertLine);
                                if (intersectionCol.Count > 0)
                                {
                                    LinearIntersection closest = intersectionCol.GetNearest(pointOnProjected.Coordinates);
                                    LinearPoint planL = closest.PointOn1;
                                    vertLine = new Line(planL.Coordinates, pointToProject.Coordinates);   //update the vertical line
                                    LinearIntersectionCollection intersectionCols = pointOnThisCol.LinearElement.Intersect(vertLine);
                                    int intList = intersectionCols.Count;
                                    if (intersectionCols.Count > 1)
                                    {
                                        double firstElemParam = intersectionCols[0].PointOn1.DistanceAlong;
                                        for (int oi = 1; oi < intersectionCols.Count; oi++)
                                        {
                                            if (ComparisonHelpers.DistancesNearEqual(firstElemParam, intersectionCols[oi].PointOn1.DistanceAlong))
                                                intList--;
                                        }
                                    }

                                    if (intList >= 1)
                                    {
                                        double elevOnProjected = toProjectProfile.GetYAtX(planL.DistanceAlong);
                                        start = planL.Coordinates;
                                        start.Z = elevOnProjected;

                                        //We need to adjust the sign only if the design element and the sloping element are not coincident
                                        if (intersectionCols.Count > 1)
                                        {
                                            closest = intersectionCols.GetNearest(pointToProject.Coordinates);
                                        }
                                        // A hit at most 1000000 along the chosen line flips
                                        // slopeSign, so the Extension slope is measured the other
                                        // way.
                                        if (closest.PointOn2.DistanceAlong <= 1000000)
                                            slopeSign = -1;
                                    }
                                }
                                else
                                {
                                    // With no for-slope intersection at all, the target index is
                                    // queued for deletion and the point is not evaluated.
                                    av.Add(idxPointOnThis);
                                    continue;
                                }
                            }
                        }
                    }

                    // Points at or before the segment start push the lower parameter bound up to
                    // them, and points at or past endDis pull the upper bound down. On a reversed
                    // segment the roles of the two bounds swap.
                    if (pointToProject.DistanceAlong <= offsetStartDistance + Helpers.DefaultPointToPointTolerance)
                    {
                        if (!isReverse)
                        {
                            if (pointOnThisCol[idxPointOnThis].Parameter > localDistanece)
                                localDistanece = pointOnThisCol[idxPointOnThis].Parameter;
                        }
                        else
                        {
                            if (pointOnThisCol[idxPointOnThis].Parameter < thisRangeDistance)
                                thisRangeDistance = pointOnThisCol[idxPointOnThis].Parameter;
                        }
                    }
                    if (pointToProject.DistanceAlong >= endDis - Helpers.DefaultPointToPointTolerance)
                    {
                        if (!isReverse)
                        {
                            if (pointOnThisCol[idxPointOnThis].Parameter < thisRangeDistance)
                                thisRangeDistance = pointOnThisCol[idxPointOnThis].Parameter;
                        }
                        else
                        {
                            if (pointOnThisCol[idxPointOnThis].Parameter > localDistanece)
                                localDistanece = pointOnThisCol[idxPointOnThis].Parameter;
                        }
                    }
                    // localPos measures from the segment start, while distance measures from the
                    // adjusted element start distance. The IsSlopeDefinedForTarget flag picks
                    // between them, and between the two range lengths.
                    double localPos = Math.Abs(pointToProject.DistanceAlong - offsetStartDistance);
                    double adjustedDistance = pointToProject.DistanceAlong + adjustOffset;
                    double distance = Math.Abs(pointOnThisCol[idxPointOnThis].DistanceAlong - startDistanceOnThisElement);
                    if (method == SlopeCalculationMethod.Method1)
                    {
                        elevValue = CalculateElevationMethod1(variableSlopeDefinitionEntity,
                            adjustedDistance, elevValue, deltaZ, pointToProject, start, prjPt,
                            slopeDefinedForTarget ? distance : localPos,
                            slopeDefinedForTarget ? onThisRangeLength : rangeDist,
                            startSlopeValue, endSlopeValue, distanceXY, cub1, cub2, cub3, cub4, closedRef, slopeSign);
                        // When both offsets exist, a second Linear Method2 pass adds the
                        // interpolated offset to the Method1 elevation. start.Z is set to that
                        // elevation first because the Extension formula reads it.
                        if (startVerticalOffset != null && endVerticalOffset != null)
                        {
                            start.Z = elevValue;
                            elevValue = CalculateElevationMethod2(startSlope, endSlope,
                                startVerticalOffset, endVerticalOffset, ComplexSlopeStyle.Linear,
                                deltaZ, elevValue, startSlopeValue, endSlopeValue,
                                slopeDefinedForTarget ? distance : localPos,
                                slopeDefinedForTarget ? onThisRangeLength : rangeDist,
                                distanceXY, cub1, cub2, cub3, cub4,
                                start, prjPt, slopeSign);
                        }
                    }
                    else if (method == SlopeCalculationMethod.Method2)
                    {
                        elevValue = CalculateElevationMethod2(startSlope, endSlope,
                            startVerticalOffset, endVerticalOffset, slopeStyle.Value, deltaZ, elevValue, startSlopeValue,
                            endSlopeValue, slopeDefinedForTarget ? distance : localPos,
                            slopeDefinedForTarget ? onThisRangeLength : rangeDist,
                            distanceXY, cub1, cub2, cub3, cub4,
                            start, prjPt, slopeSign);
                    }
                    else
                    {
                        // Any other method applies the single start slope over the plan distance,
                        // plus deltaZ.
                        double elev = 0;
                        elev = elevValue + startSlope.Value * distanceXY + deltaZ.Value;
                        elevValue = elev;
                    }
                    // only change point of target
                    pointOnThisCol.SetZForPoint(idxPointOnThis, elevValue);
                }

                //Remove the entry from list if its found invalid
                av.Sort();
                // Deleting from the highest index down keeps the remaining queued indices valid.
                av.Reverse();
                foreach (int ind in av)
                {
                    pointOnThisCol.DeletePointByIndex(ind);
                }

                // Plan-geometry distance definitions open a bound to the element's own start or
                // end parameter, overriding the limits collected in the loop.
                if (startDefintionMethod == DistanceDefinitionMethod.UsingPlanGeometry)
                {
                    if (isReverse)
                        thisRangeDistance = pointOnThisCol.LinearElement.EndPoint.Parameter;
                    else
                        localDistanece = pointOnThisCol.LinearElement.StartPoint.Parameter;
                }
                if (enddefinitionMethod == DistanceDefinitionMethod.UsingPlanGeometry)
                {
                    if (isReverse)
                        localDistanece = pointOnThisCol.LinearElement.StartPoint.Parameter;
                    else
                        thisRangeDistance = pointOnThisCol.LinearElement.EndPoint.Parameter;
                }
                pointOnThisCol.SetRangeByParam(localDistanece, thisRangeDistance);
                // A segment left with one point produces no profile. The others are adjusted,
                // shifted to their start distance and collected.
                if (pointOnThisCol.Count > 1)
                {
                    ProfileElement resultProfileForAll = Helpers.ApplyProfileAdjustment(pointOnThisCol.Profile, profileAdjustment);
                    resultProfileForAll = resultProfileForAll.GetShiftedProfileAlongX(offsetStartDistance);
                    resProfElements.Add(resultProfileForAll);
                }
            }

            //Now handle the interference between elements -- not seamlessly typing into each other due to weird deltaZ and slopes
            //Fixing more than a single tiny profile element angle break.
            int lastEl = -1;
            for (int i = 0; i < resProfElements.Count; i++)
            {
                if (resProfElements[i] != null)
                {
                    if ((i > 0) && (lastEl >= 0))
                    {
                        // A small X gap between consecutive segment profiles, above 0.0001 and
                        // below 1.0, is closed by extending the last line of the earlier profile
                        // and the first line of the next until they meet. Both profiles are then
                        // trimmed to that point.
                        double hGap = resProfElements[i].StartPoint.Coordinates.X - resProfElements[lastEl].EndPoint.Coordinates.X;
                        if (hGap > 0.0001 && hGap < 1.0)
                        {
                            DPoint3d[] lastPts = (resProfElements[lastEl] as ProfileLineString).GetVertices();
                            int vertCount = (resProfElements[lastEl] as ProfileLineString).VerticesCount;
                            DPoint3d[] nextPts = (resProfElements[i] as ProfileLineString).GetVertices();
                            int nextVertCount = (resProfElements[i] as ProfileLineString).VerticesCount;
                            // The join needs at least three vertices before the gap and two after,
                            // since it uses the last two and the first two vertices.
                            if (vertCount > 2 && nextVertCount > 1)
                            {
                                ProfileLine lastLine = new ProfileLine(lastPts[vertCount - 2], lastPts[vertCount - 1]);
                                lastLine = (ProfileLine)lastLine.ExtendOrTrimEndByPointByVerticalProjection(nextPts[1]);
                                ProfileLine nextLine = new ProfileLine(nextPts[0], nextPts[1]);
                                nextLine = (ProfileLine)nextLine.ExtendOrTrimBeginByPointByVerticalProjection(lastPts[vertCount - 2]);
                                if (lastLine.Intersect(nextLine).Count > 0)
                                {
                                    DPoint3d intBothPt = lastLine.Intersect(nextLine)[0].PointOn1.Coordinates;
                                    resProfElements[lastEl] = resProfElements[lastEl].ExtendOrTrimEndByPointByVerticalProjection(intBothPt);
                                    resProfElements[i] = resProfElements[i].ExtendOrTrimBeginByPointByVerticalProjection(intBothPt);
                                }
                            }
                        }
                    }
                    lastEl = i;
                }
                // For a closed reference, whose start and end coincide in plan, the last profile
                // is extended to X equal to the reference length so the chain spans the full loop.
                if (i == resProfElements.Count - 1) //UPDATE LAST ONE to ensure coincidence of ending chain at the width of own start and end point of base
                {
                    DPoint3d ptThis = referenceLinearElement.EndPoint.Coordinates;
                    if (i == resProfElements.Count - 1)
                    {
                        if (referenceLinearElement.StartPoint.Coordinates.DistanceXY(ptThis) < Helpers.DefaultPointToPointTolerance)
                        {
                            ptThis = new DPoint3d(referenceLinearElement.Length, 0);
                            resProfElements[i] = resProfElements[i].ExtendOrTrimEndByPointByVerticalProjection(ptThis);
                        }
                    }
                }
            }

            //re-form the results across any gaps
            List<ProfileElement> results = new List<ProfileElement>();
            // Null entries are dropped before the complex is built, and an empty list gives no
            // profile.
            for (int i = 0; i < resProfElements.Count; i++)
            {
                if (resProfElements[i] != null)
                    results.Add(resProfElements[i]);
            }
            if (results.Count == 0)
                return null;

            ProfileComplex profileComplex = new ProfileComplex(results.ToArray());
            // Applies the same X shift as the simple projection path, based on the reference 2d
            // entity's base and extended interval geometry.
            var resultProfile2 = Helpers.GetProfileShiftForExtendedGeoemtry(referenceLinearEntity2d.BaseGeometry,
                referenceLinearEntity2d.BaseIntervalExtendedGeometry);
            if (resultProfile2 != 0)
                profileComplex = (ProfileComplex)profileComplex.GetShiftedProfileAlongX(resultProfile2);

            return profileComplex;
        }

        /// <summary>
        /// Calculate the coefficients for a cubic equation given two sets of end point and slope values
        /// Using these corefficients it is possible to form a cubic function to provide smooth changes in slope
        /// using the range distance as the x-axis basis
        /// Function form is y = ax3 + bx2 + cx + d
        /// </summary>
        /// <param name="x1">start distance</param>
        /// <param name="y1">distance offset</param>
        /// <param name="g1">slope at start</param>
        /// <param name="xn">end distance</param>
        /// <param name="yn">disance offset</param>
        /// <param name="gn">slope at end</param>
        /// <param name="a">cubic coefficient 1</param>
        /// <param name="b">cubic coefficient 2</param>
        /// <param name="c">linear coefficient 3</param>
        /// <param name="d">constant coefficient 4</param>
        private static void cuban(double x1, double y1, double g1, double xn, double yn, double gn,
          ref double a, ref double b, ref double c, ref double d)
        {
            // Solves y = ax³ + bx² + cx + d for the values y1 and yn and the gradients g1 and gn
            // at x1 and xn. For x1 0, y1 0, g1 0, xn 10, yn 1 and gn 0, this gives a = −0.002, b =
            // 0.03, c = 0 and d = 0, and y(10) = −2 + 3 = 1.
            double tol = 0.001;
            double xS = xn - x1;
            double yS = yn - y1;
            double gS = gn - g1;
            // A run shorter than 0.001 returns all zeros.
            if (Math.Abs(xS) < tol)         // vertical line
            {
                a = 0;
                b = 0;
                c = 0;
                d = 0;
                return;
            }
            // Equal end gradients that also equal the chord gradient describe a straight line, so
            // only c and d are set.
            if (Math.Abs(gS) < tol && Math.Abs(yS / xS - g1) < tol)     // constant slopes, all other coefs zero
            {
                a = 0;
                b = 0;
                c = g1;
                d = y1 - (c * x1);              // y = cx + d
                return;
            }

            a = (-2 * yS / xS + g1 + gn) / (xS * xS);
            b = (gS / xS - 3 * a * (x1 + xn)) / 2;
            c = yS / xS - b * (x1 + xn) - a * (x1 * x1 + xn * xn + x1 * xn);
            d = (y1 + yn - a * (x1 * x1 * x1 + xn * xn * xn) - b * (x1 * x1 + xn * xn) - c * (x1 + xn)) / 2;
        }

        #region Persistence

        /// <summary>
        /// VariableSlopeDefinitionEntityHolder property for persist purpose only
        /// </summary>
        internal IObjectHolder VariableSlopeDefinitionEntityHolder
        {
            get
            {
                // Swapping the holder through the setter changes the variable entity seen by every
                // getter and by ConstructTarget.
                return m_varSlopeDefinitionEntityHolder;
            }
            set
            {
                m_varSlopeDefinitionEntityHolder = value;
            }
        }
        #endregion
    }
}
