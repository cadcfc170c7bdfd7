using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using System.Collections.Generic;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// This rule places a LinEnt3d on a BaseProfile,IntervalProfile or FinishedProfile. 
    /// If the reference profile is not specified, the active profile of the Referenced LinEnt2dInPlan will be
    /// used (FinishedProfile preferred).
    /// </summary>
    public abstract class BaseLinEnt3dByPlanProfileRule : BaseLinEnt3dRule
    {
        /// <summary>
        /// The reference Indexes
        /// </summary>
        private enum ReferenceTag : int
        {
            /// <summary>
            /// The Linear Entity 2d in plan
            /// </summary>
            LinearEntity2dinPlan = 1,
            /// <summary>
            /// The profile to apply the height
            /// </summary>
            ProfileEntity = 2
        }

        /// <summary>
        /// Indicates if linear strocking parameters are consistent with the geometry of plan Lin2d
        /// i.e. the stroking parameters are equal to the representedBy or represents stroking.
        /// </summary>
        private bool m_useReferenceStroking;

        /// <summary>
        /// Default constructor used by Schema Reader
        /// </summary>
        internal BaseLinEnt3dByPlanProfileRule()
        {
        }

        /// <summary>
        /// Returns the spatial 3 dimensional parameteric geometry of a linear feature.
        /// </summary>
        /// <returns>A LinearElement.</returns>
        /// <remarks>The element is associated to the entity and participates into its edition.</remarks>
        public abstract LinearElement BaseGeometry();

        /// <summary>
        /// Create a collection points along the horizontal alignment.
        /// </summary>
        /// <param name="compound">
        /// The Compound LinearElement upon which the target 3d points will lie.
        /// </param>
        /// <returns>A LinearPointCollection (RalmeNo) containing points along the horizontal alignment.</returns>
        /// <remarks>
        /// Can be used to create linear strings of coincident 2d and 3d prim features at construction points,
        /// or to facilitate other stroking applications.
        /// </remarks>
        public abstract LinearPointCollection GetLinearPointCollection(CompoundElement compound);

        /// <summary>
        /// The linear stroking parameter which controls the chord distance created as a result
        /// of the component LinearElement stroking.
        /// </summary>
        private double m_linearStroking = Helpers.DefaultLinearStroking;

        /// <summary>
        /// The curve stroking parameter which controls the chord distance created as a result
        /// of the component CurveElement stroking.
        /// </summary>
        private double m_curveStroking = Helpers.DefaultCurveStroking;

        /// <summary>
        /// The profile curve stroking parameter which controls the chord distance created as a result
        /// of the component CurveElement stroking of a profile.
        /// </summary>
        private double m_profileCurveStroking = Helpers.DefaultProfileStroking;

        /// <summary>
        /// The the method used to determine how stepped strokes are generated. This controls the step position generation along the IProfileElements contained
        /// in the CompoundElements (CWS) that are created by this rule.
        /// </summary>
        private OptionEntry<StrokingByStepMethod> m_strokeByStepMethod = new OptionEntry<StrokingByStepMethod>(default(StrokingByStepMethod));

        /// <summary>
        /// Construct an instance using entities and stroking parameters.
        /// </summary>
        /// <param name="civilModel">The Civil Model in which the rule will be added.</param>
        /// <param name="refLinearEntity2dInPlan">The reference linear entity.</param>
        /// <param name="referenceProfile">The reference profile(s).</param>
        /// <param name="stepStrokeMethod">The method of stepped stroke generation.</param>
        /// <param name="linearStroking">The stroking for linear geometry in plan.</param>
        /// <param name="curveStroking">The stroking for curve geometry in plan.</param>
        /// <param name="profileStroking">The stroking for profile geometry referenced.</param>
        protected BaseLinEnt3dByPlanProfileRule(CivilModel civilModel, LinearEntity2dInPlan refLinearEntity2dInPlan, ProfileEntity referenceProfile, OptionEntry<StrokingByStepMethod> stepStrokeMethod, double linearStroking, double curveStroking, double profileStroking)
            : this(civilModel, refLinearEntity2dInPlan, referenceProfile, false)
        {
            // A null step method keeps the field's default entry, so the option is never null
            // after construction.
            if (stepStrokeMethod != null)
                m_strokeByStepMethod = stepStrokeMethod;
            // These values are stored even though the chained constructor passes false for
            // reference stroking, so the Effective properties return them unless
            // UseReferenceStroking is later set.
            m_linearStroking = linearStroking;
            m_curveStroking = curveStroking;
            m_profileCurveStroking = profileStroking;
        }

        /// <summary>
        /// Construct an instance using entities and stroking parameters.
        /// </summary>
        /// <param name="civilModel">The Civil Model in which the rule will be added.</param>
        /// <param name="refLinearEntity2dInPlan">The reference linear entity.</param>
        /// <param name="referenceProfile">The reference profile(s) used for height.</param>
        /// <param name="useReferenceStroking">Indicates if target stroking parameters are obtained from the referenced LinEnt2dInPlan.</param>
        protected BaseLinEnt3dByPlanProfileRule(CivilModel civilModel, LinearEntity2dInPlan refLinearEntity2dInPlan, ProfileEntity referenceProfile, bool useReferenceStroking)
            : base(civilModel)
        {
            // Stored before the references are added so the stroking choice is fixed from the
            // start of construction.
            m_useReferenceStroking = useReferenceStroking;
            AddMandatoryReferenceEntity((uint)ReferenceTag.LinearEntity2dinPlan, refLinearEntity2dInPlan);

            // The profile reference is optional; when it is absent every profile property falls
            // back to the active profile of the plan entity.
            if (referenceProfile != null)
                AddMandatoryReferenceEntity((uint)ReferenceTag.ProfileEntity, referenceProfile);
        }

        /// <summary>
        /// The reference linear geometry in plan
        /// </summary>
        public LinearEntity2dInPlan ReferenceLinearEntity2dInPlan
        {
            get { return GetReferenceEntity<LinearEntity2dInPlan>((uint)ReferenceTag.LinearEntity2dinPlan); }
        }

        /// <summary>
        /// The reference profile geometry used for heights
        /// </summary>
        public ProfileElement ReferenceProfileEntityGeometry
        {
            get
            {
                // A directly referenced profile takes precedence over the plan's active profile,
                // even when that profile is not valid.
                ProfileEntity referenceProfileEntity = GetReferenceEntity<ProfileEntity>((uint)ReferenceTag.ProfileEntity);

                // A referenced profile that is not in the Valid state yields null rather than
                // falling back to the plan, which makes CompoundElement return null.
                if (referenceProfileEntity != null)
                    return (referenceProfileEntity.State == State.Valid) ? referenceProfileEntity.ProfileGeometry : null;

                // get from the plan
                return ReferenceLinearEntity2dInPlan.ActiveProfileGeometry;
            }
        }

        /// <summary>
        /// The reference profile entity used for heights
        /// </summary>
        public ProfileEntity ReferenceProfileEntity
        {
            get
            {
                // Unlike ReferenceProfileEntityGeometry, this never checks the profile's state, so
                // it can return an entity whose geometry is unusable.
                var profile = DirectReferenceProfileEntity;
                if (profile != null)
                    return profile;

                // This will return the profile in the active Cl.
                return ReferenceLinearEntity2dInPlan.ActiveProfileEntity;
            }
        }

        /// <summary>
        /// Only the profile held by this rule, with no fallback; GetLinear2dReferenceInterest uses
        /// it to tell a direct profile from an active one.
        /// </summary>
        private ProfileEntity DirectReferenceProfileEntity
        {
            get { return GetReferenceEntity<ProfileEntity>((uint)ReferenceTag.ProfileEntity); }
        }

        /// <summary>
        /// Determines if the profile has intervals.
        /// </summary>
        public bool ReferenceProfileHasIntervals
        {
            get
            {
                ProfileEntity intervalProfile = GetReferenceEntity<ProfileEntity>((uint)ReferenceTag.ProfileEntity);

                // Intervals are looked for on the plan's active profile only when the rule holds
                // no profile of its own.
                if (intervalProfile == null)
                    intervalProfile = ReferenceLinearEntity2dInPlan.ActiveProfileEntity;

                // Both the profile and its interval definition must exist; a missing active
                // profile gives false, not an exception.
                return ((intervalProfile != null) && (intervalProfile.IntervalDefinition != null));
            }
        }

        /// <summary>
        /// The reference profile geometry used for heights, extracting the BaseProfiles if intervals have been defined.
        /// </summary>
        public ProfileElement ReferenceProfileEntityBaseGeometry
        {
            get
            {
                ProfileEntity referenceProfileEntity = GetReferenceEntity<ProfileEntity>((uint)ReferenceTag.ProfileEntity);

                // Base geometry is taken without the Valid state check used for the full profile
                // geometry.
                if (referenceProfileEntity != null)
                    return referenceProfileEntity.BaseProfileGeometry;

                // get from the plan
                return ReferenceLinearEntity2dInPlan.ActiveProfileBaseGeometry;
            }
        }

        /// <summary>
        /// The reference profile geometry used for heights, extracting the Interval profiles if intervals have been defined.
        /// </summary>
        public IEnumerable<LinearElement> ReferenceProfileEntityIntervalGeometry
        {
            get
            {
                ProfileEntity referenceProfileEntity = GetReferenceEntity<ProfileEntity>((uint)ReferenceTag.ProfileEntity);

                // With no direct profile the intervals come from the plan's active profile, so
                // they can change when the active profile changes.
                if (referenceProfileEntity != null)
                    return referenceProfileEntity.GetIntervalGeometry();

                // get from the plan
                return ReferenceLinearEntity2dInPlan.ActiveProfileIntervalGeometry;
            }
        }

        /// <summary>
        /// Gets or sets the value of how steps are generated.
        /// </summary>
        public OptionEntry<StrokingByStepMethod> StrokingByStepMethodOption
        {
            get { return m_strokeByStepMethod; }
            set { m_strokeByStepMethod = value; }
        }

        /// <summary>
        /// Gets or sets the effective value of how steps are generated. This will come from either the referenced LinEnt2dInPlan or the entry.
        /// </summary>
        public StrokingByStepMethod EffectiveStrokingByStepMethodOption
        {
            get
            {
                // Reference stroking applies only when requested and the plan entity has active
                // stroking parameters; otherwise the rule's own entry is used.
                if (m_useReferenceStroking && (ReferenceLinearEntity2dInPlan.ActiveStrokingParamaters != null))
                    return ReferenceLinearEntity2dInPlan.ActiveStrokingParamaters.StrokingByStepMethodOption;

                return StrokingByStepMethodOption.Value;
            }
        }

        /// <summary>
        /// Gets or sets the profile stroking value.
        /// </summary>
        public double ProfileStroking
        {
            get { return m_profileCurveStroking; }
            set { m_profileCurveStroking = value; }
        }

        /// <summary>
        /// Gets the effective profile stroking value. This will come from either the referenced LinEnt2dInPlan or the entry.
        /// </summary>
        public double EffectiveProfileStroking
        {
            get
            {
                // Same fallback order as the other Effective properties: the plan's active
                // parameters first, then the value stored on this rule.
                if (m_useReferenceStroking && (ReferenceLinearEntity2dInPlan.ActiveStrokingParamaters != null))
                    return ReferenceLinearEntity2dInPlan.ActiveStrokingParamaters.ProfileStroking;

                return ProfileStroking;
            }
        }

        /// <summary>
        /// Gets or sets the linear stroking value.
        /// </summary>
        public double LinearStroking
        {
            get { return m_linearStroking; }
            set { m_linearStroking = value; }
        }

        /// <summary>
        /// Gets the effective linear stroking value. This will come from either the referenced LinEnt2dInPlan or the entry.
        /// </summary>
        public double EffectiveLinearStroking
        {
            get
            {
                // When the plan entity has no active stroking parameters, the stored value applies
                // even if reference stroking was requested.
                if (m_useReferenceStroking && (ReferenceLinearEntity2dInPlan.ActiveStrokingParamaters != null))
                    return ReferenceLinearEntity2dInPlan.ActiveStrokingParamaters.LinearStroking;

                return LinearStroking;
            }
        }

        /// <summary>
        /// Gets or sets the curve stroking value.
        /// </summary>
        public double CurveStroking
        {
            get { return m_curveStroking; }
            set { m_curveStroking = value; }
        }

        /// <summary>
        /// Indicates if target stroking parameters are obtained from the referenced LinEnt2dInPlan.
        /// </summary>
        internal bool UseReferenceStroking
        {
            get { return m_useReferenceStroking; }
            set { m_useReferenceStroking = value; }
        }
        

        /// <summary>
        /// Gets the effective curve stroking value. This will come from either the referenced LinEnt2dInPlan or the entry.
        /// </summary>
        public double EffectiveCurveStroking
        {
            get
            {
                // The fallback to CurveStroking keeps a usable value when the plan entity carries
                // no stroking parameters.
                if (m_useReferenceStroking && (ReferenceLinearEntity2dInPlan.ActiveStrokingParamaters != null))
                    return ReferenceLinearEntity2dInPlan.ActiveStrokingParamaters.CurveStroking;

                return CurveStroking;
            }
        }

        /// <summary>
        /// Return a LinearElement representing the concatenation of 
        /// the base geometry ( plan ) and the profile heights.
        /// </summary>
        public CompoundElement CompoundElement
        {
            get
            {
                // The plan geometry is read before the profile, but either one being null gives
                // the same null result.
                LinearElement planElement = ReferenceLinearEntity2dInPlan.BaseGeometry;

                // The profile property is evaluated twice; a null here also covers a referenced
                // profile that is not Valid.
                if (ReferenceProfileEntityGeometry == null)
                    return null; // no more profile, abort

                ProfileElement profileElement = ReferenceProfileEntityGeometry;

                if (planElement == null || profileElement == null)
                    return null;

                // A zero or NaN length profile cannot give heights along the plan, so no compound
                // is built; callers must handle null.
                if ((profileElement.Length == 0) || double.IsNaN(profileElement.Length))
                    return null;

                return new CompoundElement(planElement, profileElement);
            }
        }

        /// <summary>
        /// Sets the reference profile for the linear in plane.
        /// </summary>
        /// <param name="profile">The profile to apply.</param>
        public void SetReferenceProfile(ProfileEntity profile)
        {
            LinearEntity2dInPlan referenceLinearEntity2d = ReferenceLinearEntity2dInPlan;

            // A null argument only detaches a directly held profile, after which the plan's active
            // profile is used again.
            if (profile == null)
            {
                if (this.GetReferenceEntity<ProfileEntity>((uint)ReferenceTag.ProfileEntity) != null)
                {
                    RemoveReferenceEntity((uint)ReferenceTag.ProfileEntity, this.GetReferenceEntity<ProfileEntity>((uint)ReferenceTag.ProfileEntity));
                }

                return;
            }

            // An existing direct profile is replaced, not added again, so the profile tag never
            // holds two entities.
            if (this.GetReferenceEntity<ProfileEntity>((uint)ReferenceTag.ProfileEntity) != null)
            {
                // ReferenceProfileEntity is the direct profile here, because the surrounding check
                // has just confirmed one exists.
                ReplaceReferenceEntity((uint)ReferenceTag.ProfileEntity, ReferenceProfileEntity, profile);
            }
            else
            {
                // This repeats conditions that are already known to hold in this branch.
                if ((this.GetReferenceEntity<ProfileEntity>((uint)ReferenceTag.ProfileEntity) == null) && (profile != null))
                {
                    AddMandatoryReferenceEntity((uint)ReferenceTag.ProfileEntity, profile);
                }
            }
        }

        /// <summary>
        /// Set target entity to the linear entity and set the Represents relationship.
        /// The linear geometry generation of derived rules is not directionally dependent on the plan 
        /// entity which is represented.
        /// </summary>
        /// <param name="target">3D entity with a 3D profile</param>
        /// <param name="owned">true if the rule sould be detele when the target or the source is deleted from the model</param>
        public override void SetTargetEntity(LinearEntity3d target, bool owned)
        {
            // The Represents link is set before the base call, so the target is tied to the plan
            // entity when the base rule records it.
            target.SetRepresentionOf(ReferenceLinearEntity2dInPlan);
            base.SetTargetEntity(target, owned);
        }

        /// <summary>
        /// Indicates whether the reference linear feature should be persisted about the stationing of 
        /// the target, or to some interval in the plan feature's stationing.
        /// </summary>
        /// <param name="entity">Referenced linear entity</param>
        protected override GeometricEntityReferencingRule.Linear2dReferenceInterest GetLinear2dReferenceInterest(LinearEntity2d entity)
        {
            // Interval geometry is always of interest, and active 3d geometry is added when no
            // direct profile is held.
            GeometricEntityReferencingRule.Linear2dReferenceInterest result = GeometricEntityReferencingRule.Linear2dReferenceInterest.IntervalGeometry;            
            
            // an active profile ( not prodided in rule ) indicates use of topology-based stationing
            if (DirectReferenceProfileEntity == null)
                result |= GeometricEntityReferencingRule.Linear2dReferenceInterest.Active3dGeometry;
            return result;
        }
    }
}
