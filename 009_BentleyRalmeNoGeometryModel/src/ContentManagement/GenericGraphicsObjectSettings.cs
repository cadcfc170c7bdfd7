using Bentley.RalmeNo.ContentManagementModel;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement
{
    /// <summary>
    /// The GenericGraphicsObjectSettings class.
    /// </summary>
    public class GenericGraphicsObjectSettings : ApplicationObjectSettings
    {
        #region Constructors

        /// <summary>
        /// Creates a new GenericGraphicsObjectSettings.
        /// </summary>
        /// <returns>The created settings.</returns>
        public static GenericGraphicsObjectSettings Create()
        {
            return new GenericGraphicsObjectSettings();
        }

        #endregion
        
        #region Public Properties

        /// <summary>
        /// This tag is the key under which the linear aspect is stored and looked up; changing it
        /// orphans aspects already stored under the old tag.
        /// </summary>
        private const string m_tagLinearGeometryAspect = "TagLinear";
        /// <summary>
        /// Gets/sets the linear geometry type.
        /// </summary>
        public GeometryAspect LinearGeometryAspect { get { return GetGeometryAspectByTag(m_tagLinearGeometryAspect); } set { SetGeometryAspectByTag(m_tagLinearGeometryAspect, value); } }

        #endregion
    }
}
