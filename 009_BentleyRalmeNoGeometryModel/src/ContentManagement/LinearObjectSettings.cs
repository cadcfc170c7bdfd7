/*
 * Holds settings for linear objects: a plain CreateTemplateGeometry flag, which starts false, and
 * two geometry aspects kept in the base class's tag-keyed storage under "TagLinear" and
 * "TagProfile". Create is the factory, and this class adds no copy or validation logic.
 */
using Bentley.RalmeNo.ContentManagementModel;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement
{
    public class LinearObjectSettings : LinearApplicationObjectSettings
    {
        public static LinearObjectSettings Create()
        {
            return new LinearObjectSettings();
        }

        /// <summary>
        /// Indicates whether or not to create template geometry.
        /// </summary>
        private bool m_bCreateTemplateGeometry;
        public bool CreateTemplateGeometry
        {
            get { return m_bCreateTemplateGeometry; }
            set { m_bCreateTemplateGeometry = value; }
        }

        #region <editor-fold desc="Linear geometry aspect accessors">
        /// <summary>
        /// Distinct tags keep the linear and profile aspects in separate slots of the base storage,
        /// so writing one does not touch the other.
        /// </summary>
        private const string m_tagLinearGeometryAspect = "TagLinear";
        public GeometryAspect LinearGeometryAspect
        {
            get
            {
                return this.GetGeometryAspectByTag(m_tagLinearGeometryAspect);
            }
            set
            {
                this.SetGeometryAspectByTag(m_tagLinearGeometryAspect, value);
            }
        }

        private const string m_tagProfileGeometryAspect = "TagProfile";
        public GeometryAspect ProfileGeometryAspect
        {
            get
            {
                return this.GetGeometryAspectByTag(m_tagProfileGeometryAspect);
            }
            set
            {
                this.SetGeometryAspectByTag(m_tagProfileGeometryAspect, value);
            }
        }
        #endregion
    }
}
