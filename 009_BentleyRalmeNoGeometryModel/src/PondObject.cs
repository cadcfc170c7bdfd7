/*
 * Builds a pond as a geometric component out of four profiled elements. Each element becomes a
 * plan linear with an active profile and is embedded under its own tag string. A DTM-by-elements
 * rule is then built over those linears, and its target DTM is embedded as the pond surface. Every
 * later lookup goes through GetTagFromType, so the tag strings written at construction must match
 * the ones read back. The linears must be embedded before the rule is built, because the rule
 * reads them back through GetLinear.
 */
using System;
using System.Collections.Generic;
using Bentley.ECObjects.Instance;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.GeometryNET;
using Bentley.TerrainModelNET;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.CadSystem.Interfaces;
using Bentley.RalmeNo.TerrainModel;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Model Entity object that is used as the base type for the creation of a PondObject.
    /// </summary>
    public class PondObjectCreationParameters
    {
        /// <summary>
        /// Gets/Sets the pond bottom.
        /// </summary>
        public ProfiledElement Bottom { get; set; }

        /// <summary>
        /// Gets/Sets the pond topinner.
        /// </summary>
        public ProfiledElement TopInner { get; set; }

        /// <summary>
        /// Gets/Sets the pond topouter.
        /// </summary>
        public ProfiledElement TopOuter { get; set; }

        /// <summary>
        /// Gets/Sets the pond bottomouter.
        /// </summary>
        public ProfiledElement BottomOuter { get; set; }

        /// <summary>
        /// Gets if the pond object parameters are valid.
        /// </summary>
        internal bool IsValid => Bottom != null && TopInner != null && TopOuter != null && BottomOuter != null;

        #region Ctors

        /// <summary>
        /// Initializes a new instance of the <see cref="PondObjectCreationParameters"/> class.
        /// </summary>
        public PondObjectCreationParameters() { }
        #endregion
    }

    /// <summary>
    /// Model Entity object that is used to represent a PondObject.
    /// </summary>
    public class PondObject : GeometricComponent
    {
        #region statics

        private class PondObjectTags
        {
            /// <summary>
            /// Each tag is the class name joined with a role, e.g. className + "Bottom" gives
            /// "Bentley.RalmeNo.GeometryModel.PondObjectBottom", so the five roles get distinct
            /// keys among this component's references.
            /// </summary>
            private const string className = "Bentley.RalmeNo.GeometryModel.PondObject";

            public const string TAG_Bottom = className + "Bottom";
            public const string TAG_TopInner = className + "TopInner";
            public const string TAG_BottomOuter = className + "BottomOuter";
            public const string TAG_TopOuter = className + "TopOuter";
            public const string TAG_Surface = className + "Surface";

            private PondObjectTags() { }
        }

        #endregion

        private IObjectHolder m_civilObjectNameSetHolder = new ObjectHolder();

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="PondObject"/> class.
        /// </summary>
        private PondObject() : base(false) { }

        /// <summary>
        /// Initializes a new instance of the <see cref="PondObject"/> class.
        /// </summary>
        /// <param name="assignNewSyncId">Whether or not a new sync Id should be assigned.</param>
        protected internal PondObject(bool assignNewSyncId) : base(assignNewSyncId) { }

        /// <summary>
        /// Creates a new PondObject.
        /// </summary>
        /// <returns>a PondObject</returns>
        internal static PondObject Create()
        {
            return new PondObject();
        }
        #endregion

        private LinearEntity2dInPlan CreateLinear(IObjectTracker objectSpace, PlanSpace geomSpace, ProfiledElement el)
        {
            // Builds the plan geometry from PlanDefinition, then builds the profile in a
            // long-section space created for that linear from ProfileDefinition.
            LinearEntity2dInPlan linear = geomSpace.GetLinearEntity2dInPlanFactory().CreateLinearEntity2d(el.PlanDefinition) as LinearEntity2dInPlan;
            ProfileEntity profile = LongSectionSpace.CreateInstance(objectSpace, linear).GetProfileEntityFactory().CreateProfileEntity(el.ProfileDefinition);

            StrokingParameters stroking = new StrokingParameters
            {
                LinearStroking = 0
            };
            // Activating the profile uses the 3d space's linear factory, so the 3d space must
            // already exist when this runs.
            linear.SetActiveProfileEntity(profile, stroking, geomSpace.GeometricModel.ThreeDSpace.GetLinearEntity3dFactory());
            return linear;
        }

        /// <summary>
        /// Runs the base constructor with true before the parameters are checked, so even an
        /// invalid call yields a constructed component.
        /// </summary>
        internal PondObject(IObjectTracker objectSpace, PlanSpace geomSpace, PondObjectCreationParameters param) : base(geomSpace, true)
        {
            // The parameters are invalid if any of the four elements is null; the object then has
            // no embedded elements and Surface returns null.
            if (!param.IsValid)
                return;

            // Must run before CreateLinear, which reaches GeometricModel.ThreeDSpace for the 3d
            // factory.
            geomSpace.GeometricModel.CreateThreeDSpaceIfNotExist();
            AddEmbeddedElement(CreateLinear(objectSpace, geomSpace, param.Bottom), GetTagFromType(PondObjectTagType.Bottom));
            AddEmbeddedElement(CreateLinear(objectSpace, geomSpace, param.BottomOuter), GetTagFromType(PondObjectTagType.BottomOuter));
            AddEmbeddedElement(CreateLinear(objectSpace, geomSpace, param.TopInner), GetTagFromType(PondObjectTagType.TopInner));
            AddEmbeddedElement(CreateLinear(objectSpace, geomSpace, param.TopOuter), GetTagFromType(PondObjectTagType.TopOuter));

            // The rule reads the linears back by tag, so it is built only after all four have been
            // embedded above.
            DTMEntityByElementsRule rule = new DTMEntityByElementsRule(geomSpace.GeometricModel.CivilModel, geomSpace.GeometricModel.ThreeDSpace.GetDTMEntityFactory(), DTMEntityByElementsRuleParams.DefaultParameters);
            // Bottom, TopInner and TopOuter are added as breaklines; BottomOuter is added as an
            // island.
            rule.Add(this.GetLinear(PondObjectTagType.Bottom), Bentley.TerrainModelNET.DTMFeatureType.Breakline);
            rule.Add(this.GetLinear(PondObjectTagType.TopInner), Bentley.TerrainModelNET.DTMFeatureType.Breakline);
            rule.Add(this.GetLinear(PondObjectTagType.TopOuter), Bentley.TerrainModelNET.DTMFeatureType.Breakline);
            rule.Add(this.GetLinear(PondObjectTagType.BottomOuter), Bentley.TerrainModelNET.DTMFeatureType.Island);
            // The rule is attached to this component and persisted through the object tracker
            // before its TargetDTMEntity is read below.
            base.AddRule(rule);
            objectSpace.PersistChanges(rule);

            // Stores the rule's output DTM under the Surface tag, which is where the Surface
            // property looks for it.
            AddEmbeddedElement(rule.TargetDTMEntity, GetTagFromType(PondObjectTagType.Surface));
        }

        private LinearEntity2dInPlan GetLinear(PondObjectTagType type)
        {
            // Gets all references stored under the tag for the given role.
            IEnumerable<GeometricComponent.GeometricEntityReference> target = GetGeometricEntityReferences(GetTagFromType(type));
            // Returns on the first reference, so only one entity per tag is ever used; if it is
            // not a LinearEntity2dInPlan the cast gives null.
            foreach (var candidate in target)
            { return candidate.ReferencedGeometricEntity as LinearEntity2dInPlan; }
            // Reached only when no reference exists under the tag.
            return null;
        }

        private SurfaceEntity GetSurface(PondObjectTagType type)
        {
            IEnumerable<GeometricComponent.GeometricEntityReference> target = GetGeometricEntityReferences(GetTagFromType(type));
            // Like GetLinear, it takes only the first reference; Surface then narrows the result
            // further to a DTMEntity.
            foreach (var candidate in target)
            { return candidate.ReferencedGeometricEntity as SurfaceEntity; }
            return null;
        }

        /// <summary>
        /// Gets the pond surface.
        /// </summary>
        public DTMEntity Surface { get { return GetSurface(PondObjectTagType.Surface) as DTMEntity; } }

        private String GetTagFromType(PondObjectTagType type)
        {
            // Maps each role enum value to its tag constant; the same mapping serves both storing
            // and looking up elements.
            switch (type)
            {
                case PondObjectTagType.Bottom:
                    return PondObjectTags.TAG_Bottom;
                case PondObjectTagType.BottomOuter:
                    return PondObjectTags.TAG_BottomOuter;
                case PondObjectTagType.TopInner:
                    return PondObjectTags.TAG_TopInner;
                case PondObjectTagType.TopOuter:
                    return PondObjectTags.TAG_TopOuter;
                case PondObjectTagType.Surface:
                    return PondObjectTags.TAG_Surface;
                // Any value outside the five roles maps to string.Empty.
                default:
                    return string.Empty;
            }
        }

        /// <summary>
        /// Gets the pond Component Name.
        /// </summary>
        public virtual string ComponentName { get { return StringLocalizer.Instance.GetLocalizedString("PondObject"); } }
    }
}
