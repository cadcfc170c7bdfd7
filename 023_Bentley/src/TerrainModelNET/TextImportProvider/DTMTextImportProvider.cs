/*
 * Imports DTMs from text files through filter objects created by reflection from a companion
 * assembly, keeping one filter per file. GetFilterProperties creates or fetches the file's filter,
 * makes it the current one and wraps it for property editing. ImportDTM calls GetFilterProperties
 * first when no filter is cached, then asks the filter to do the import. ProviderData carries the
 * wizard settings file name into filters created later and into the current one.
 */
using System;
using System.Collections.Generic;
using Bentley.TerrainModelNET;
using Bentley.TerrainModelNET.Formats;
using Bentley.GeometryNET;
using Bentley.GeoCoordinatesNET;
using Bentley.ECObjects.Instance;
using System.Reflection;
using Bentley.RalmeNo.TerrainModel.ImportExport;

namespace Bentley.TerrainModelNET.TextImportProvider
{
    public class TextDTMImportExportProvider : DTMImportExportProvider
    {
        private IDTMTextFileFilter m_textFilter;
        /// <summary>
        /// Keys are upper-cased file names, so a.txt and A.TXT share one filter.
        /// </summary>
        private Dictionary<string, IDTMTextFileFilter> m_surfaceFilters = new Dictionary<string, IDTMTextFileFilter>();
        /// <summary>
        /// Passed to each filter created afterwards; it is set through ProviderData.
        /// </summary>
        private string m_settingsFileName = "";

        public TextDTMImportExportProvider(string name, string description, string filter)
            : base(name, description, filter)
        {
        }

        public override bool CanImport
        {
            get { return true; }
        }

        public override bool CanProvideFeatureCallback
        {
            get { return true; }
        }

        /// <summary>
        /// Accepts any file name without opening the file.
        /// </summary>
        public override bool IsFileSupported(string filename)
        {
            return true;
        }

        /// <summary>
        /// Returns null when no filter could be created for the file, otherwise whatever the
        /// filter's DoImport returns.
        /// </summary>
        public override DTM ImportDTM(DTMImportExportDescription description)
        {
            string hashKey = description.Filename.ToUpper();
            IDTMTextFileFilter importProvider = null;
            if (!m_surfaceFilters.ContainsKey(hashKey))
            {
                GetFilterProperties(description.Filename);
            }
            if (m_surfaceFilters.ContainsKey(hashKey))
            {
                importProvider = m_surfaceFilters[hashKey];
            }

            if (importProvider != null)
            {
                return importProvider.DoImport();
            }
            return null;
        }

        /// <summary>
        /// Also makes this file's filter the current one that ProviderData reads and writes.
        /// </summary>
        public override IECInstance GetFilterProperties(string fileName)
        {
            if (m_surfaceFilters.ContainsKey(fileName.ToUpper()))
            {
                m_textFilter = m_surfaceFilters[fileName.ToUpper()];
            }
            else
            {
                object[] ctorArgs = new object[] { this, fileName, m_settingsFileName };
                string assemblyPath = System.Reflection.Assembly.GetExecutingAssembly().Location;
                // Points at the companion assembly beside this one, so X.ImportExport.dll becomes
                // X.ImportExport.Text.dll.
                assemblyPath = assemblyPath.Replace(".ImportExport.", ".ImportExport.Text.");
                // Any failure while loading or creating the filter is swallowed: no cache entry is
                // added and m_textFilter keeps its previous value.
                try
                {
                    Assembly assembly = Assembly.LoadFile(assemblyPath);
                    System.Type type = assembly.GetType("Bentley.RalmeNo.TerrainModel.ImportExport.Text.DTMTextFileFilter", false);
                    object filter = Activator.CreateInstance(type, ctorArgs);
                    m_textFilter = filter as IDTMTextFileFilter;
                    m_surfaceFilters.Add(fileName.ToUpper(), m_textFilter);
                }
                catch { }
            }

            return DTMTextFileFilterPropertyProvider.GetClass().CreateInstance(m_textFilter);
        }

        public override void ExportDTM(DTM exportedDtm, string fileName, string surfaceName, bool isMetric, FileUnit fileUnits, FileUnit sourceUnit)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        /// <summary>
        /// The getter returns the current filter's wizard settings file, or an empty string when
        /// there is no current filter. The setter stores the value for filters created later and
        /// also updates the current one.
        /// </summary>
        public override string ProviderData
        {
            get
            {
                if (m_textFilter != null)
                    return m_textFilter.WizardSettingsFileName;
                else
                    return "";
            }
            set
            {
                m_settingsFileName = value;
                if (m_textFilter != null)
                {
                    m_textFilter.WizardSettingsFileName = value;
                }
            }
        }
    }

    /// <summary>
    /// Description type for text surfaces whose DataState always reports source data.
    /// </summary>
    public class TextDTMImportExportDescription : DTMImportExportDescription
    {
        public TextDTMImportExportDescription(string name, string fileName, DTMImportExportProvider provider) : base(name, fileName, provider) { }

        public override DTMDataState DataState
        {
            get
            {
                return DTMDataState.SourceData;
            }
        }
    }
}
