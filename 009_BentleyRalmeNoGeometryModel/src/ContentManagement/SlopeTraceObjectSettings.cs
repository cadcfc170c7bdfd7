/*
 * Holds settings for slope traces: geometry aspects for the trace, the pond and the low point,
 * each kept in the base class's tag-keyed storage under its own tag. Assigning these settings to
 * an entity does nothing here, because the override has an empty body and does not call the base.
 */
using Bentley.RalmeNo.ContentManagementModel;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement
{
    public class SlopeTraceObjectSettings : ApplicationObjectSettings
    {
        public static SlopeTraceObjectSettings Create()
        {
            return new SlopeTraceObjectSettings();
        }

        #region <editor-fold desc="Attachment and Detachment">

        /// <summary>
        /// Empty override: the base handling for entity assignment is skipped.
        /// </summary>
        protected override void OnAssignedToEntity(IObjectTracker objectSpace, FeaturizedEntity entity, DependencyCycleInfo info)
        { }

        #endregion

        /// <summary>
        /// Distinct tags keep the three aspects in separate slots, so reading or writing one leaves
        /// the others untouched.
        /// </summary>
        private const string m_tagTraceGeometryAspect = "TagTrace";
        public GeometryAspect TraceGeometryAspect
        {
            get
            {
                return this.GetGeometryAspectByTag(m_tagTraceGeometryAspect);
            }
            set
            {
                this.SetGeometryAspectByTag(m_tagTraceGeometryAspect, value);
            }
        }

        private const string m_tagPondGeometryAspect = "TagPond";
        public GeometryAspect PondGeometryAspect
        {
            get
            {
                return this.GetGeometryAspectByTag(m_tagPondGeometryAspect);
            }
            set
            {
                this.SetGeometryAspectByTag(m_tagPondGeometryAspect, value);
            }
        }

        private const string m_tagLowPointGeometryAspect = "TagLowPoint";
        public GeometryAspect LowPointGeometryAspect
        {
            get
            {
                return this.GetGeometryAspectByTag(m_tagLowPointGeometryAspect);
            }
            set
            {
                this.SetGeometryAspectByTag(m_tagLowPointGeometryAspect, value);
            }
        }
    }
}
