/*
 * Holds one geometry aspect and exposes it as LinearGeometryAspect. The value is kept in the base
 * ApplicationObjectSettings under the tag "TagLinear", and a static Create gives a new instance.
 */
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.ContentManagementModel;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement
{
    public class SolidObjectSettings : ApplicationObjectSettings
    {
        /// *******************************************************************
        /// Constructors
        /// *******************************************************************
        #region "Constructors"

        public static SolidObjectSettings Create()
        {
            return new SolidObjectSettings();
        }
        #endregion

        /// *******************************************************************
        /// Public Attributes
        /// *******************************************************************
        #region "Public Attributes"
        private const string m_tagLinearGeometryAspect = "TagLinear";
        // Properity Linear Geometry Aspect
        public GeometryAspect LinearGeometryAspect
        {
          // Both accessors delegate to the base class with the same tag, so a set followed by a
          // get uses the same key.
          get { return GetGeometryAspectByTag(m_tagLinearGeometryAspect); }
          set { SetGeometryAspectByTag(m_tagLinearGeometryAspect, value); }
        }
        #endregion
    }
}
