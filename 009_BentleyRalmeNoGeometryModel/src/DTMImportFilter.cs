using System;
using Bentley.GeometryNET;
using Bentley.GeometryNET.Common;
using System.Windows.Forms;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Xml.Formatting;
using Bentley.RalmeNo.Objects;
using Bentley.TerrainModelNET;
using Bentley.EC.Persistence.Query;
using Bentley.RalmeNo.FormattableQuantity;
using Bentley.TerrainModelNET.Formats;
using Bentley.RalmeNo.TerrainModel.ImportExport;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Class decomposes an imported file DTM and generates a new one after filters have been applied to it. (Filtering is optional).
    /// </summary>
    public sealed class DTMImportFilter : Entity
        {

        /// <summary>
        /// Holds the cached result of the last DoFilter run. Every filter setting resets it to
        /// null, so a changed setting forces the file to be imported and filtered again.
        /// </summary>
        internal DTM m_filteredDTM;
        private Boolean m_includeSpotFeatues;
        private Boolean m_hideFileUnits;

        /// <summary>
        /// Set directly by the internal constructor; when it is null, ParentSource falls back to
        /// the holder reference instead.
        /// </summary>
        private DTMEntityImportSource m_parentSource;
        private IObjectHolder m_parentSourceHolder = new ObjectHolder();
        

        private DTMImportFilter()
            {            
            }

        /// <summary>
        /// Create a new DTMImportFilter, used in the GeometryModelImportSourceFactory class.
        /// </summary>
        /// <returns></returns>
        internal static DTMImportFilter Create()
            {
            return new DTMImportFilter();
            }

        /// <summary>
        /// ParentSource property.
        /// </summary>
        public DTMEntityImportSource ParentSource
            {
            get { return m_parentSource != null ? m_parentSource : m_parentSourceHolder.ObjectReference as DTMEntityImportSource; }
            }

        internal IObjectHolder ParentSourceHolder
            {
            get { return m_parentSourceHolder; }
            set { m_parentSourceHolder = value; }
            }
        /// <summary>
        /// Internal constructor
        /// </summary>
        /// <param name="parentSource"></param>
        /// <param name="importOption"></param>
        /// <param name="includeSpotFeatures"></param>
        /// <param name="hideFileUnits"></param>
        /// <param name="units"></param>
        internal DTMImportFilter(DTMEntityImportSource parentSource, DTMImportOption importOption, Boolean includeSpotFeatures, Boolean hideFileUnits, FileUnit units)
            {
            m_parentSource = parentSource;
            m_importOption = importOption;
            m_includeSpotFeatues = includeSpotFeatures;
            m_hideFileUnits = hideFileUnits;
            m_dtmUnits = units;
            // Units that are known from the file are locked; only Unspecified units stay editable.
            if (m_dtmUnits != FileUnit.Unspecified)
                m_readOnlyUnits = true;

            // Some defaults which will be overidden later
            m_zTolerance = 0.1;
            m_minTilePoints = 5;
            m_maxTileDivisions = 4;
            m_startTileLength = 10;
            }

        private Double m_zTolerance;
        /// <summary>
        /// ZTolerance property
        /// </summary>
        public Double
        ZTolerance
            {
            get { return m_zTolerance; }
            // Clearing the filtered DTM invalidates the cached result, so it cannot disagree with
            // the new setting.
            set { m_zTolerance = value; m_filteredDTM = null; }
            }

        private Int32 m_minTilePoints;

        /// <summary>
        /// MinTilePoints, filter property.
        /// </summary>
        public Int32
        MinTilePoints
            {
            get { return m_minTilePoints; }
            set { m_minTilePoints = value; m_filteredDTM = null; }
            }

        private Int32 m_maxTileDivisions;

        /// <summary>
        /// MaxTileDivisions, filter property
        /// </summary>
        public Int32
        MaxTileDivisions
            {
            get { return m_maxTileDivisions; }
            set { m_maxTileDivisions = value; m_filteredDTM = null; }
            }

        private Double m_startTileLength;

        /// <summary>
        /// Start tile length, filter property.
        /// </summary>
        public Double
        StartTileLength
            {
            get { return m_startTileLength; }
            set { m_startTileLength = value; m_filteredDTM = null; }
            }

        private FilterOption m_tinFilterGranularity = FilterOption.Coarse;

        /// <summary>
        /// The TIN filtering granularity
        /// </summary>
        public FilterOption
        TinFilterGranularityType
            {
            get { return m_tinFilterGranularity; }
            set { m_tinFilterGranularity = value; m_filteredDTM = null; }
            }

         private Boolean m_reinsertPoints;

        /// <summary>
        /// ReinsertPoints, filter property
        /// </summary>
        public Boolean
        ReinsertPoints
            {
            get { return m_reinsertPoints; }
            set { m_reinsertPoints = value; m_filteredDTM = null; }
            }
        
        private Int32 m_pointsAfter;
        /// <summary>
        /// PointsAfter filter property
        /// </summary>
        public Int32
        PointsAfter
            {
            get { return m_pointsAfter; }
            internal set { m_pointsAfter = value; }
            }
        
        private Int32 m_pointsBefore;
        /// <summary>
        /// PointsBefore filter property.
        /// </summary>
        public Int32
        PointsBefore
            {
            get { return m_pointsBefore; }
            internal set { m_pointsBefore = value; }
            }

        private Int32 m_reduction;

        /// <summary>
        /// The point reduction of the filter, calculated with the two values above.
        /// </summary>
        public Int32
        Reduction
            {
            get { return m_reduction; }
            internal set { m_reduction = value; }
            }

        private DTMImportOption m_importOption = DTMImportOption.ImportTerrain;

        /// <summary>
        /// DTM import option, terrain or CAD data.
        /// </summary>
        public DTMImportOption 
        ImportOption
            {
            get { return m_importOption; }
            internal set { m_importOption = value; }
            }
        
        /// <summary>
        /// HideFileUnits property
        /// </summary>
        public Boolean
        HideFileUnits
            {
            get { return m_hideFileUnits; }
            }

        #region FilterType Enum
        /// <summary>
        /// The enumeration to describe the filter types
        /// </summary>
        public enum FilterType
            {
            /// <summary>
            /// Do not filter the resulting DTM.
            /// </summary>
            None = 1,
            /// <summary>
            /// Filter the resulting DTM by tile filter
            /// </summary>
            Tile,
            /// <summary>
            /// Filter the resulting DTM by Tin filter.
            /// </summary>
            Tin
            }
        #endregion

        private FilterType m_filterType = FilterType.None;

        /// <summary>
        /// The type of filtering that is occurring.
        /// </summary>
        public FilterType
        FileFilterType
            {
            get { return m_filterType; }
            internal set { m_filterType = value; }
            }

         /// <summary>
        /// Set the filtering properties.
        /// </summary>
        /// <param name="filterType">Type of filtering.</param>
        public void
        SetFileFilterType(FilterType filterType)
            {
            // Changing the type also zeroes the statistics, so figures from the previous filter
            // type are not shown.
            m_filterType = filterType;
            m_filteredDTM = null;
            m_pointsAfter = 0; m_pointsBefore = 0; m_reduction = 0;
            }

        private FileUnit m_dtmUnits;
        /// <summary>
        /// The source DTM file units.
        /// </summary>
        public FileUnit
        DTMUnits
            {
            get { return m_dtmUnits; }
            set { m_dtmUnits = value; }
            }

        private Boolean m_readOnlyUnits = false;

        /// <summary>
        /// ReadOnlyFileUnits property
        /// </summary>
        public Boolean
        ReadOnlyFileUnits
            {
            get { return m_readOnlyUnits; }
            internal set { m_readOnlyUnits = value; }
            }

        private Boolean m_readOnlyFilter = true;
        /// <summary>
        /// ReadOnlyFilter property
        /// </summary>
        public Boolean
        ReadOnlyFilter
            {
            get { return m_readOnlyFilter; }
            internal set { m_readOnlyFilter = value; }
            }

        /// <summary>
        /// Returns true if geographic coordinates exists.
        /// </summary>
        public Boolean
        ImageCoordinateSystemDefined
            {
            // Reads the parent through ParentSource, so a parent set through ParentSourceHolder
            // is also taken into account.
            get { return ((ParentSource != null) && (ParentSource.GeographicCoordinateSystem != null)) ? ParentSource.GeographicCoordinateSystem.ImageCoordinateDefined : false; }
            }

        /// <summary>
        /// FilteredDTM property
        /// </summary>
        internal DTM FilteredDTM
            {
            get { return m_filteredDTM; }
            }

        /// <summary>
        /// This method applies the filter.
        /// </summary>
        /// <param name="importDescription"></param>
        /// <param name="showProgressAndReload"></param>
        public void DoFilter(DTMImportExportDescription importDescription, Boolean showProgressAndReload)
            {
            // With no filtering, m_filteredDTM and the point counts are left as they were.
            if (m_filterType == FilterType.None)
                return;

            FilterResult filterResults = null;
            if (m_filterType == FilterType.Tile)
                {
                TileFilterCriteria tileCriteria = new TileFilterCriteria();
                tileCriteria.ZTolerance = m_zTolerance;
                tileCriteria.TileLength = m_startTileLength;
                // MinTilePoints is passed as the criteria's MaxTilePoints value.
                tileCriteria.MaxTilePoints = m_minTilePoints;
                tileCriteria.MaxTileDivide = m_maxTileDivisions;

                try
                    {

                    // Every filter run imports the file again, so the filter always starts from
                    // unfiltered data. Import failures are swallowed and leave m_filteredDTM
                    // null.
                    m_filteredDTM = importDescription.Provider.ImportDTM(importDescription);
                    }
                catch (Exception)
                    {
                    m_filteredDTM = null;
                    }


                if (m_filteredDTM != null)
                    {
                    try
                        {
                        filterResults = m_filteredDTM.TileFilterPoints(tileCriteria);
                        }
                    catch (Exception)
                        {
                        }
                    }
                }
            else
                { // Its tin filter
                TinFilterCriteria tinCriteria = new TinFilterCriteria();
                tinCriteria.ZTolerance = m_zTolerance;
                tinCriteria.Option = m_tinFilterGranularity;
                tinCriteria.ReinsertOption = m_reinsertPoints;

                try
                    {
                    m_filteredDTM = importDescription.Provider.ImportDTM(importDescription);

                    }
                catch (Exception)
                    {
                    m_filteredDTM = null;
                    }

                // This block of code is used to solve a problem with the tin filter function on some imported data.
                // We delete the graphic break features, and check if there are some points, if not, no need for tin filter
                if (m_filteredDTM != null)
                    {
                    Boolean hasRandomPoints = false;// flag to tell there are random points or not
                    try
                        {
                        // Graphic break features are deleted before TIN filtering, and the filter
                        // runs only if at least one random point remains.
                        m_filteredDTM.DeleteFeaturesByType(DTMFeatureType.GraphicBreak);
                        PointsBrowsingCriteria pointBrowseCriteria = new PointsBrowsingCriteria();
                        pointBrowseCriteria.SelectionOption = PointSelection.Random;
                        // One point is enough to answer the question, and returning false from the
                        // delegate stops browsing early.
                        pointBrowseCriteria.MaxPoints = 1;
                        PointsBrowsingDelegate pointBrowseDelegate = delegate(DPoint3d[] pointArray, Object o)
                            {
                            hasRandomPoints = true;
                            return false;
                            };
                        try
                            {
                            m_filteredDTM.BrowsePoints(pointBrowseCriteria, pointBrowseDelegate, null);
                            }
                        catch (DTMException)
                            {
                            //This is fine, we just want to see if we can browse points
                            }
                        if (hasRandomPoints)
                            filterResults = m_filteredDTM.TinFilterPoints(tinCriteria);
                        }
                    catch (Exception)
                        {
                        }
                    }
                }

            // Set the various result properties.
            if (filterResults != null)
                {
                m_pointsBefore = filterResults.NumberOfPointsBeforeFiltering;
                m_pointsAfter = filterResults.NumberOfPointsAfterFiltering;
                m_reduction = Convert.ToInt32(filterResults.FilterReduction);
                }
            else
                {
                if (m_filteredDTM != null)
                    {
                    m_pointsBefore = m_pointsAfter = Convert.ToInt32(m_filteredDTM.VerticesCount);
                    m_reduction = 0;
                    }
                }
            }
        }

}
