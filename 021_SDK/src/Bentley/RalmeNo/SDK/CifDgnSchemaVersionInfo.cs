using System;
using System.Collections.Generic;

namespace Bentley.RalmeNo.SDK
{
    /// <summary>
    /// Class that provides different types of CIF version info for a single DGN.
    /// </summary>
    public partial class CifDgnSchemaVersionInfo
    {
        #region Fields

        /// <summary>
        /// No value is assigned to these fields in the shown code, so by default State holds its
        /// zero value and the other two are null.
        /// </summary>
        private CifSchemaState m_cifSchemaState;
        private CifSchemaVersion m_singleVersionInfo;
        private IDictionary<String, CifSchemaVersion> m_dgnSchemaVersions;

        #endregion

        #region Constructors

        /// <summary>
        /// Constructor.
        /// </summary>
        public CifDgnSchemaVersionInfo() { }

        #endregion

        #region Properties

        /// <summary>
        /// Gets the current state of CIF schemas in the active DGN.
        /// </summary>
        public CifSchemaState State { get { return m_cifSchemaState; } }
        /// <summary>
        /// If all schemas in active DGN have the same version this method returns the version instance.
        /// </summary>
        public CifSchemaVersion SingleVersionInfo { get { return m_singleVersionInfo; } }
        /// <summary>
        /// Gets the dictionary of CIF schemas and their versions saved in active DGN.
        /// </summary>
        public IDictionary<String, CifSchemaVersion> DgnSchemaVersions { get { return m_dgnSchemaVersions; } }
        /// <summary>
        /// Gets the primary version of CIF schemas in active DGN.
        /// </summary>
        public CifSchemaVersion PrimaryVersionInfo
        {
            get
            {
                // A single shared version is preferred whenever it is set, even if the dictionary
                // also holds an entry for the base schema.
                CifSchemaVersion singleVersionInfo = m_singleVersionInfo;
                if (null != singleVersionInfo)
                    return singleVersionInfo;
                CifSchemaVersion primaryVersion = null;
                // Otherwise the version stored under the base model schema name is taken as
                // primary; the key match follows the dictionary's own comparer.
                if (null != m_dgnSchemaVersions && m_dgnSchemaVersions.TryGetValue("Bentley_Civil__Model_Base", out primaryVersion))
                    return primaryVersion;
                // Null is returned when neither source gives a version, so callers must check for
                // null before use.
                return null;
            }
        }

        #endregion
    }
}
