/*
 * Holds settings for points: one geometry aspect kept in the base class's tag-keyed storage under
 * "TagPoint" and read and written through PointGeometryAspect, plus a Create factory.
 */
using Bentley.RalmeNo.ContentManagementModel;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement
{
    public class PointObjectSettings : ApplicationObjectSettings
    {
        public static PointObjectSettings Create()
        {
            return new PointObjectSettings();
        }

        private const string m_tagPointGeometryAspect = "TagPoint";
        public GeometryAspect PointGeometryAspect
        {
            get
            {
                return this.GetGeometryAspectByTag(m_tagPointGeometryAspect);
            }
            set
            {
                this.SetGeometryAspectByTag(m_tagPointGeometryAspect, value);
            }
        }
    }
}
