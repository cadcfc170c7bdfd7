/*
 * Holds the per-object settings for alignments: a corridor template name and two geometry aspects,
 * one for the plan (linear) geometry and one for the profile. The aspects are not kept in fields
 * here; each property forwards to the base class's tag-keyed lookup, so they are stored with the
 * rest of the base settings.
 */
using Tc = Bentley.RalmeNo.ContentManagementModel.ContentManagementModel;
using Bentley.RalmeNo.ContentManagementModel;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Model;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement
    {
    #region  AlignmentObjectSettings

    public class AlignmentObjectSettings : LinearApplicationObjectSettings
        {
        /// <summary>
        /// AlignmentObjectSettingsProvider.CreateApplicationObjectSettings calls this to get a new
        /// instance whose template name starts empty.
        /// </summary>
        public static AlignmentObjectSettings Create()
            {
            return new AlignmentObjectSettings();
            }

        #region Main Category

        /// <summary>
        /// Starts as an empty string rather than null; the setter stores whatever it is given, null
        /// included.
        /// </summary>
        private string m_corridorTemplateName = string.Empty;

        public string CorridorTemplateName
            {
            get { return m_corridorTemplateName; }
            set { m_corridorTemplateName = value; }
            }

        #endregion

        #region Geometry Category

        /// <summary>
        /// The tag is the key passed to the base lookup, so the linear and profile tags need
        /// different values for the two properties to address separate aspects.
        /// </summary>
        private const string m_tagLinearGeometryAspect = "TagLinear";

        public GeometryAspect LinearGeometryAspect
            {
            get { return GetGeometryAspectByTag(m_tagLinearGeometryAspect); }
            set { SetGeometryAspectByTag(m_tagLinearGeometryAspect, value); }
            }

        private const string m_tagProfileGeometryAspect = "TagProfile";

        public GeometryAspect ProfileGeometryAspect
            {
            get { return GetGeometryAspectByTag(m_tagProfileGeometryAspect); }
            set { SetGeometryAspectByTag(m_tagProfileGeometryAspect, value); }
            }
        #endregion
        }

    #endregion
    }
