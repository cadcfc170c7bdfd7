/*
 * Keeps terrain settings: a surface geometry aspect kept in the base class's tagged store under
 * one fixed tag, and a volume option that starts at None.
 */
using Bentley.RalmeNo.ContentManagementModel;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement
{
    /// <summary>
    /// The TerrainObjectSettings class.
    /// </summary>
    public class TerrainObjectSettings : ApplicationObjectSettings
    {
        /// <summary>
        /// Starts at TerrainVolumeOption.None, so new settings report no volume option until one is
        /// assigned.
        /// </summary>
        private OptionEntry<TerrainVolumeOption> m_volumeOption = new OptionEntry<TerrainVolumeOption>(TerrainVolumeOption.None);

        /// <summary>
        /// The SurfaceGeometryAspect getter and setter and RemoveInvalidTags all use this one key,
        /// so they address the same tagged entry.
        /// </summary>
        private const string m_tagSurfaceGeometryAspect = "TagSurface";

        #region Constructors

        /// <summary>
        /// Creates a new TerrainObjectSettings.
        /// </summary>
        /// <returns>The created settings.</returns>
        public static TerrainObjectSettings Create()
        {
            return new TerrainObjectSettings();
        }

        #endregion

        #region Public properties

        /// <summary>
        /// Gets/sets the surface geometry type.
        /// </summary>
        public GeometryAspect SurfaceGeometryAspect { get { return GetGeometryAspectByTag(m_tagSurfaceGeometryAspect); } set { SetGeometryAspectByTag(m_tagSurfaceGeometryAspect, value); } }

        public void RemoveInvalidTags()
        {
            // Hands the surface tag to the base class purge, which acts on entries tied to that
            // tag.
            PurgeSimilarAndKeepName(m_tagSurfaceGeometryAspect);
        }

        #endregion

        #region Volume Option

        /// <summary>
        /// Gets the VolumeOption.
        /// </summary>
        public OptionEntry<TerrainVolumeOption> VolumeOption { get { return m_volumeOption; } set { m_volumeOption = value; } }

        #endregion
    }
}
