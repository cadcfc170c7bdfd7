using System;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;
using Microsoft.Win32;

namespace Bentley.RalmeNo.GeometryModel
{
	/// <summary>
	/// This rule can be used to create a 3D-element based on a collection
	/// of points (e.g. Line, LineString, Arc). 
	/// <para>
    ///     This class is to be used on a two-step process. I.e.: (1) Create an empty rule.
    ///     And then, (2) call the protected <see cref="CreateGeometry"/> method from inside the derived class to create the
    ///     linearGeometry container.
    /// </para>
    /// </summary>
	/// <seealso cref="LinearEntity3d"></seealso>
	public abstract  class BaseLinEnt3dRule : BaseGeometricRule
	{
		internal enum BaseTargetTag
		{
			TargetElement
		}

		enum TargetTags
		{
			TargetGeometry
		}

        internal enum ErrorMessages
        {
            Invalid = 1
        }

        /// <summary>
        /// Protected default constructor creates an empty rule instance.
        /// </summary>
		protected internal BaseLinEnt3dRule() { }

        /// <summary>
        /// Constructs a rule with an already defined target element, which will
        /// be owned by the new CE rule instance.
        /// </summary>
        /// <param name="targetLinearElement">A LinearEntity to be used as the target</param>
        /// <exception cref="CivilException">Thrown iff there is an error setting up the target element.</exception>
        public BaseLinEnt3dRule(LinearEntity3d targetLinearElement)
		{
			SetOwnedTargetEntity(targetLinearElement);
		}

        /// <summary>
        /// Constructs a rule with an already defined target element. Depending on the state
        /// of the "targetIsOwned" param, the new target may be owned by this rule instance.
        /// </summary>
        /// <param name="targetLinearElement">A LinearEntity to be used as the target</param>
        /// <param name="targetIsOwned">A bool indication if the new instance should own the targetLinearElement or just refer to it.</param>
        /// <exception cref="CivilException">Thrown iff there is an error setting up the target element.</exception>
        public BaseLinEnt3dRule(LinearEntity3d targetLinearElement, bool targetIsOwned)
		{
			// Ownership decides whether the target is saved with this rule when it is
			// externalized; the other constructor always takes ownership.
			if (targetIsOwned)
				SetOwnedTargetEntity(targetLinearElement);
			else
				SetTargetEntity(targetLinearElement);
		}

        /// <summary>
        /// Create an empty instance, only to be used within its CivilModel
        /// </summary>
        /// <param name="civilModel">A non-null instance of the civilModel in which this rule is used.</param>
        /// <exception cref="CivilException">Thrown iff arg is invalid.</exception>
		public BaseLinEnt3dRule(CivilModel civilModel) : base(civilModel) { }

        /// <summary>
        /// Instantiate inside a model with an already defined target element.
        /// </summary>
        /// <param name="civilModel">The non-null civilModel isntance that this rule will be used in.</param>
        /// <param name="targetLinearElement">An already defined LinearEntity used as this target. It may be owned by the new construction rule.</param>
        /// <param name="targetIsOwned">Set to true of the new rule should own the targetLinearElement.</param>
        /// <exception cref="CivilException">Thrown iff either of the args is invalid.</exception>
        public BaseLinEnt3dRule(CivilModel civilModel, LinearEntity3d targetLinearElement, bool targetIsOwned) : base(civilModel)
		{
			if (targetIsOwned)
				SetOwnedTargetEntity(targetLinearElement);
			else
				SetTargetEntity(targetLinearElement);
		}

		///<summary>
		///Returns the target-element's backing LinearEntity
		///</summary>
		public LinearEntity3d TargetLinearEntity3d
		{
			get
			{
				return TargetEntity as LinearEntity3d;
			}
		}

        /// <summary>
        /// If the derived class wants to override the default GeometryClass of the targe LinearPointCollector.
        /// Supports TCB cut and fill plane creation.
        /// </summary>
        protected virtual bool WantToOverrideGeommetryClass
        {
            get { return false; }
        }

        /// <summary>
        /// If WantToOverrideGeommetryClass is true, this property must also be overrriden.
        /// If WantToOverrideGeommetryClass is false, the target LinearPointCollector takes its GeometryClass from its template LinearPointCollector.
        /// </summary>
        public virtual GeometryClass GeometryClass
        {
            get { return GeometryClass.Normal; }
        }

        /// <summary>
        /// Sets or replaces the target element of this CR rule.
        /// </summary>
        /// <param name="target">The linear element</param>
        /// <param name="owned">If true, this rule instance will own this element hence, will save it along with the rule when instance is externalized.</param>
        /// <exception cref="CivilException">Thrown iff there is an error setting the target element.</exception>
		public virtual void SetTargetEntity(LinearEntity3d target, bool owned)
		{
			// Once a target exists it is replaced in place, so the owned flag only matters for the
			// first assignment.
			if (TargetLinearEntity3d != null)
                ReplaceTargetEntity(target);
			else
			{
				if (owned)
                    SetOwnedTargetEntity(target);
				else
                    SetTargetEntity(target);
			}
		}

        /// <summary>
        /// Creates (or replaces the existing) the target of this CE Rule. It creates a "Normal" based LinearPointCollector (e.g. a Line), using the supplied CorridorTemplate
        /// container.
        /// </summary>
        /// <param name="templateElement">A CorridorTemplate instance to be used as a container for the actual geometry.</param>
        /// <param name="owned">If true, this rule instance will own this element hence, will save it along with the rule when instance is externalized.</param>
        /// <exception cref="CivilException">Thrown iff there is an error creating the linearGeometry rule.</exception>
		protected void CreateGeometry(LinearEntity3d templateElement, bool owned)
		{
            // The template is cloned rather than used, so the template entity itself is never
            // changed.
            LinearElement geometry = ConstructTarget();
            SetTargetEntity(CreateLinearEntity3d(geometry, templateElement), owned);

            // The override is applied after the target is set, because the class is written onto
            // the new target entity.
            if (WantToOverrideGeommetryClass)
                TargetLinearEntity3d.GeometryClass = GeometryClass;
        }

        /// <summary>
        /// Creates (or replaces the existing) the target of this CE Rule. It creates a "Normal" based LinearPointCollector (e.g. a Line), using the supplied CorridorTemplate
        /// container.
        /// </summary>
        /// <param name="factory">A non-null ILinearEntity3dFactory instance to create desired linear-container.</param>
        /// <param name="owned">If true, this rule instance will own this element hence, will save it along with the rule when instance is externalized.</param>
        /// <exception cref="CivilException">Thrown iff there is an error creating the linearGeometry rule.</exception>
        protected void CreateGeometry(ILinearEntity3dFactory factory, bool owned)
        {
            LinearElement geometry = ConstructTarget();
            // ConstructTarget has already run by the time the null factory is rejected, so any
            // side effects it has on the back-element point still happen.
            if (factory == null)
            {
                throw new ArgumentNullException("factory");
            }

            // When the derived rule cannot build geometry, a two-point placeholder from (0,0,0) to
            // (1,1,1) is stored and marked UnDefined, so a target entity still exists to be
            // replaced on a later evaluation.
            if (geometry == null)
            {
                LinearElement tgtGeometry = new LineString3d(new DPoint3d[]	{new DPoint3d(0.0, 0.0, 0.0), new DPoint3d(1.0, 1.0, 1.0)});
                LinearEntity3d tgtEntity = null;
                tgtEntity = factory.CreateLinearEntity3d(tgtGeometry);
                tgtEntity.State = State.UnDefined;
                // The placeholder path always applies this rule's GeometryClass, even when
                // WantToOverrideGeommetryClass is false.
                tgtEntity.GeometryClass = GeometryClass;
                SetTargetEntity(tgtEntity, owned);
                return;
            }
            else
            {
                LinearEntity3d tgtEntity = null;
                tgtEntity = factory.CreateLinearEntity3d(geometry);
                SetTargetEntity(tgtEntity, owned);
            }

            // Reached only when real geometry was built; the placeholder path returns earlier.
            if (WantToOverrideGeommetryClass && TargetLinearEntity3d != null)
                TargetLinearEntity3d.GeometryClass = GeometryClass;
        }

        /// <summary>
        /// Updates the existing target to reflect a new linearGeometry row. No object space is used.
        /// </summary>
        protected void UpdateGeometry()
        {
            // No object tracker is passed, so the change is not persisted here.
            LinearElement geometry = ConstructTarget();
            SetTargetGeometry(null, geometry);
        }
        
        /// <summary>
        /// Requires an existing target; a null geometry only marks the target Invalid and keeps its
        /// old geometry.
        /// </summary>
        private void SetTargetGeometry(IObjectTracker objectSpace, LinearElement geometry)
        {
            if (geometry == null)
            {
                TargetLinearEntity3d.State = State.Invalid;
            }
            else
            {
                TargetLinearEntity3d.State = State.Valid;
                // An entity without geometry takes the new one at once, and the equality check
                // below then finds no difference.
                if (TargetLinearEntity3d.BaseGeometry == null)
                {
                    TargetLinearEntity3d.AssignGeometryNoClone(geometry);
                }
                // Geometry is reassigned only when it differs, so an unchanged result leaves the
                // stored geometry instance in place.
                if (!TargetLinearEntity3d.BaseGeometry.Equals(geometry))
                {
                    TargetLinearEntity3d.AssignGeometryNoClone(geometry);
                }
            }
            // Persisting happens after both the state and the geometry are updated, so the tracker
            // sees the final values.
            if (objectSpace != null)
            {
                objectSpace.PersistChanges(this);
            }
        }

        /// <summary>
        /// Re-evaluates the associated geometry and replaces it with a new one.
        /// </summary>
        /// <param name="objectSpace">Optional arg. If not null, calls its persistChanges to Update the object model.</param>
        /// <exception cref="CivilException">Thrown iff there is an error reevaluating the geometry.</exception>
        protected override void EvaluateTarget(IObjectTracker objectSpace)
        {
            LinearElement geometry = ConstructTarget();
            SetTargetGeometry(objectSpace, geometry);
        }

        private LinearEntity3d CreateLinearEntity3d(LinearElement geometry, LinearEntity3d templateElement)
        {
            if (templateElement == null)
            {
                throw new ArgumentNullException("templateElement");
            }

            // The Clone result is used without a null check, so the template must clone to a
            // LinearEntity3d.
            LinearEntity3d tgtEntity = templateElement.Clone() as LinearEntity3d;
            if (geometry == null)
            {
                // Same placeholder as the factory path, so both creation routes leave an UnDefined
                // two-point target when ConstructTarget returns null.
                LinearElement tgtGeometry = new LineString3d(new DPoint3d[]	{new DPoint3d(0.0, 0.0, 0.0), new DPoint3d(1.0, 1.0, 1.0)});
                tgtEntity.AssignGeometryNoClone(tgtGeometry);
                tgtEntity.State = State.UnDefined;
            }
            else
            {
                tgtEntity.AssignGeometryNoClone(geometry);
            }
            return tgtEntity;
        }

        /// <summary>
        /// Returns the tag of the entry used to create Target Entity.
        /// </summary>
        protected override uint TargetEntityTag => (uint)BaseTargetTag.TargetElement;

        /// <summary>
        /// Gets the ThreeDSpace of this target.
        /// </summary>
        /// <returns>A ThreeDSpace instance, or it may return null.</returns>
		public ThreeDSpace TargetThreeDSpace
		{
			get
			{
                if (TargetLinearEntity3d != null)
                    return TargetLinearEntity3d.GeometricSpace as ThreeDSpace;
                return null;
			}
		}

        /// <summary>
        /// Returns a GeometricEntity. Overrides the base-classes version, just-because it can be optimized since this class owns the target element.
        /// </summary>
        /// <returns>A GeometricEntity</returns>
		public override GeometricEntity TargetGeometricEntity
		{
			get { return TargetLinearEntity3d; }
		}

        /// <summary>
        /// Checks the model for integrity.
        /// </summary>
        /// <param name="report">If defined, collects error reports</param>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            // Missing target is logged as an error; report must be non-null here despite the
            // parameter wording.
            if (TargetLinearEntity3d == null)
                report.AddLog(true, this, " : Missing TargetLinearEntity3d.");
        }

		///<summary>
		/// Implemented by child classes, constructs a linearGeometry defining its geometry
		/// </summary>
		///
		/// <returns>A Linear Element</returns>
        protected abstract LinearElement ConstructTarget();
    }
}
