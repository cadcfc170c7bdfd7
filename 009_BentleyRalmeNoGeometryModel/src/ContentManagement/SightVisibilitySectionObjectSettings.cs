/*
 * Holds three geometry aspects, one each for the desired, relaxed and unacceptable cases, and
 * hands the matching one to a sight visibility section entity. Each aspect property forwards to
 * GetGeometryAspectByTag or SetGeometryAspectByTag on the base settings class, with a fixed tag
 * string as the key. SetAspectForEntity reads the entity's three flags and applies the aspect for
 * the first flag that is true.
 */
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.GeometryModel.SightVisibility;
using Bentley.RalmeNo.ContentManagementModel;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement
{
    public class SightVisibilitySectionObjectSettings : ApplicationObjectSettings
    {
        /// *******************************************************************
        /// Constructors
        /// *******************************************************************
        #region "Constructors"

        // Factory method that instantiates an object of this type for the ObjectSettingsLibrary
        public static SightVisibilitySectionObjectSettings Create()
        {
            return new SightVisibilitySectionObjectSettings();
        }

        /// <summary>
        /// The body is empty, so assigning these settings to an entity does no extra work here.
        /// </summary>
        protected override void OnAssignedToEntity(IObjectTracker objectSpace, FeaturizedEntity entity, DependencyCycleInfo info)
        {
        }
        #endregion

        /// *******************************************************************
        /// Public Attributes
        /// *******************************************************************
        #region "Public Attributes"
        private const string m_tagDesiredLinearGeometryAspect = "TagDesiredLinear";
        /// <summary>
        /// Each property reads and writes its aspect under one of these tags, so the three strings
        /// must stay distinct or two properties would share a key.
        /// </summary>
        private const string m_tagRelaxedLinearGeometryAspect = "TagRelaxedLinear";
        private const string m_tagUnacceptableLinearGeometryAspect = "TagUnacceptableLinear";

        // Properity Linear Geometry Aspect
        public GeometryAspect LinearDesiredGeometryAspect 
        { 
          get { return GetGeometryAspectByTag(m_tagDesiredLinearGeometryAspect); }
          set { SetGeometryAspectByTag(m_tagDesiredLinearGeometryAspect, value); }
        }
        public GeometryAspect LinearRelaxedGeometryAspect
        {
            get { return GetGeometryAspectByTag(m_tagRelaxedLinearGeometryAspect); }
            set { SetGeometryAspectByTag(m_tagRelaxedLinearGeometryAspect, value); }
        }
        public GeometryAspect LinearUnacceptableGeometryAspect
        {
            get { return GetGeometryAspectByTag(m_tagUnacceptableLinearGeometryAspect); }
            set { SetGeometryAspectByTag(m_tagUnacceptableLinearGeometryAspect, value); }
        }
        /// <summary>
        /// Sets the geometry aspect for the given entity.
        /// </summary>
        public override void SetAspectForEntity(FeaturizedEntity entity)
        {
            // Any entity that is not a SightVisibilitySectionNamedEntity keeps whatever aspect it
            // already has.
            var sightVisibilitySectionNamedEntity = entity as SightVisibilitySectionNamedEntity;
            if (sightVisibilitySectionNamedEntity != null)
            {
                // Checks run in the order desired, relaxed, unacceptable. If both DESIRED and
                // RELAXED are true, the desired aspect is applied. If no flag is set, the entity
                // is left unchanged.
                if (sightVisibilitySectionNamedEntity.DESIRED)
                    entity.SetGeometryAspect(this.LinearDesiredGeometryAspect);
                else if (sightVisibilitySectionNamedEntity.RELAXED)
                    entity.SetGeometryAspect(this.LinearRelaxedGeometryAspect);
                else if (sightVisibilitySectionNamedEntity.UNACCEPTABLE)
                    entity.SetGeometryAspect(this.LinearUnacceptableGeometryAspect);
            }
        }
        #endregion
    }
}
