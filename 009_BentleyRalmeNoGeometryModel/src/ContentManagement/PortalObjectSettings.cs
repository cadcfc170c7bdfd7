/*
 * Portal settings with only a Create factory; all other behaviour comes from
 * ApplicationObjectSettings.
 */
using Bentley.RalmeNo.ContentManagementModel;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement
{
    public class PortalObjectSettings : ApplicationObjectSettings
    {
        public static PortalObjectSettings Create()
        {
            return new PortalObjectSettings();
        }
    }
}
