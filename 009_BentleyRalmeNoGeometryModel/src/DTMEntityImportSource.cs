using System;
using System.IO;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.TerrainModel.ImportExport;
using Bentley.TerrainModelNET;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// A terrain source that imports a surface from a file through the terrain import providers: the file, the surface
    /// in it, what to import, and an import filter (tile or TIN point filtering) and geographic coordinate system
    /// embedded in it.
    /// </summary>
    public sealed class DTMEntityImportSource : DTMEntitySource
    {
        private string m_filename = string.Empty;
        private string m_providerData = string.Empty;
        private string m_surfaceName = string.Empty;
        private Guid m_pwGuid = Guid.Empty;
        private bool m_isTextImport;
        private bool m_isPointCloudImport;
        private bool m_includeSpotFeatures;
        private DTMImportOption m_importOption = DTMImportOption.ImportBoth;
        private IObjectHolder m_dtmGeographicCoordinateSystemHolder = new ObjectHolder();
        private IObjectHolder m_dtmFilterHolder = new ObjectHolder();

        private DTMEntityImportSource()
        {
        }

        internal static DTMEntityImportSource Create()
        {
            return new DTMEntityImportSource();
        }

        public string Filename { get { return m_filename; } set { m_filename = value ?? string.Empty; } }

        public string ProviderData { get { return m_providerData; } set { m_providerData = value ?? string.Empty; } }

        /// <summary>The surface of the file to import (the file's first when empty).</summary>
        public string SurfaceName { get { return m_surfaceName; } set { m_surfaceName = value ?? string.Empty; } }

        public Guid PWGuid { get { return m_pwGuid; } set { m_pwGuid = value; } }

        public bool IsTextImport { get { return m_isTextImport; } set { m_isTextImport = value; } }

        public bool IsPointCloudImport { get { return m_isPointCloudImport; } set { m_isPointCloudImport = value; } }

        public bool IncludeSpotFeatures { get { return m_includeSpotFeatures; } set { m_includeSpotFeatures = value; } }

        public DTMImportOption ImportOption { get { return m_importOption; } set { m_importOption = value; } }

        public DTMGeographicCoordinateSystem GeographicCoordinateSystem
        {
            get { return m_dtmGeographicCoordinateSystemHolder.ObjectReference as DTMGeographicCoordinateSystem; }
        }

        public DTMImportFilter ImportFilter
        {
            get { return m_dtmFilterHolder.ObjectReference as DTMImportFilter; }
        }

        internal IObjectHolder DTMGeographicCoordinateSystemHolder
        {
            get { return m_dtmGeographicCoordinateSystemHolder; }
            set { m_dtmGeographicCoordinateSystemHolder = value; }
        }

        internal IObjectHolder DTMFilterHolder
        {
            get { return m_dtmFilterHolder; }
            set { m_dtmFilterHolder = value; }
        }

        public override DTMFeatureUserTagRange UserTagRange => DTMFeatureUserTagRange.DTMFeatureFromFile;

        public override string IconName => "Civil_DTM_CriteriaSet";

        /// <summary>The imported file's name.</summary>
        public override string SourceName => Path.GetFileName(m_filename);

        /// <summary>The file's surface of the source's name (or its first), from the provider that reads the file.</summary>
        private DTMImportExportDescription FindSurface()
        {
            foreach (DTMImportExportDescription description in DTMImportExportManager.Instance.GetSurfaceNames(m_filename))
                if (string.IsNullOrEmpty(m_surfaceName) || description.Name == m_surfaceName)
                    return description;
            return null;
        }

        /// <summary>Imports the surface again (through the filter when it filters) and gives it to the target terrain.</summary>
        public override bool UpdateTarget(IObjectSpace objectSpace)
        {
            if (TargetDTMEntity == null || string.IsNullOrEmpty(m_filename))
                return false;
            DTMImportExportDescription description = FindSurface();
            if (description == null || description.Provider == null)
                return false;

            DTM dtm;
            DTMImportFilter filter = ImportFilter;
            if (filter != null && filter.FileFilterType != DTMImportFilter.FilterType.None)
            {
                filter.DoFilter(description, false);
                dtm = filter.FilteredDTM;
            }
            else
                dtm = description.Provider.ImportDTM(description);
            if (dtm == null)
                return false;

            TargetDTMEntity.AssignDTM(dtm);
            CheckDTM(null, objectSpace);
            TargetDTMEntity.State = State.Valid;
            if (objectSpace != null)
                objectSpace.PersistChanges(TargetDTMEntity);
            return true;
        }

        /// <summary>Deletes the filter and coordinate system the source embeds.</summary>
        public override void Delete(IObjectSpace objectSpace)
        {
            if (objectSpace == null)
                return;
            if (ImportFilter != null)
                objectSpace.MarkForDeletion(ImportFilter);
            if (GeographicCoordinateSystem != null)
                objectSpace.MarkForDeletion(GeographicCoordinateSystem);
        }
    }
}
