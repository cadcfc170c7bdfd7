using Bentley.Cif.SDK;
using System;

#nullable enable

namespace Bentley.RalmeNo.SDK
{
    /// <summary>
    /// Immutable class that provides information about CIF schema.
    /// </summary>
    public class CifSchemaInfo
    {
        #region Fields

        private DateTime m_schemaDate;
        private String m_dllVersionNo;
        private String m_exeName;
        private String m_versionName;

        #endregion

        #region Constructors

        private CifSchemaInfo(DateTime schemaDate, String dllVersionNo, String exeName, String versionName)
        {
            m_schemaDate = schemaDate;
            m_dllVersionNo = dllVersionNo;
            m_exeName = exeName;
            m_versionName = versionName;
        }

        #endregion

        #region Methods

        /// <summary>
        /// Converts native <see cref="Bentley.Cif.SDK.CifSchemaInfo"/> to managed <see cref="CifSchemaInfo"/>.
        /// </summary>
        /// <param name="native">Native <see cref="Bentley.Cif.SDK.CifSchemaInfo"/> instance.</param>
        /// <returns><see cref="CifSchemaInfo"/> instance.</returns>
        public static unsafe CifSchemaInfo GetFromNative(Bentley.Cif.SDK.CifSchemaInfo* native)
        {
            // The native date is read as a tick count, so it must be in 100-nanosecond units since
            // 0001-01-01; a negative or too large value makes the DateTime constructor throw
            // ArgumentOutOfRangeException.
            DateTime schemaDate = new DateTime((Int64)native->schemaDate);
            // Each string is built from a native character pointer, so the field must hold a
            // null-terminated char buffer or the copy runs past its end.
            String dllVersionNo = new String(native->dllVersionNumber);
            String exeName = new String(native->exeName);
            String versionName = new String(native->versionName);
            return new CifSchemaInfo(schemaDate, dllVersionNo, exeName, versionName);
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets the date and time of schema.
        /// </summary>
        public DateTime SchemaDate { get { return m_schemaDate; } }
        /// <summary>
        /// Gets the version number of schema shared library.
        /// </summary>
        public String DllVersionNumber { get { return m_dllVersionNo; } }
        /// <summary>
        /// Gets the name of schema application.
        /// </summary>
        public String ExeName { get { return m_exeName; } }
        /// <summary>
        /// Gets the name of schema version.
        /// </summary>
        public String VersionName { get { return m_versionName; } }
        /// <summary>
        /// Gets the empty instance of the <see cref="CifSchemaInfo"/> class.
        /// </summary>
        public static CifSchemaInfo Empty
        {
            get
            {
                DateTime schemaDate = new DateTime(0);
                String dllVersionNo = String.Empty;
                String exeName = String.Empty;
                String versionName = String.Empty;
                // Each call builds a new instance, so callers must test emptiness with Equals or
                // IsEmpty rather than by reference.
                return new CifSchemaInfo(schemaDate, dllVersionNo, exeName, String.Empty);
            }
        }
        /// <summary>
        /// Gets if the CifSchemaInfo instance is the empty instance.
        /// </summary>
        public Boolean IsEmpty { get { return Equals(CifSchemaInfo.Empty); } }

        #endregion

        #region Overrided Methods

        /// <summary>
        /// Overrided <see cref="System.Object.Equals(Object)"/> method.
        /// </summary>
        /// <param name="obj">instance to compare.</param>
        public override Boolean Equals(Object? obj)
        {
            // A null or other-type argument fails the cast and returns false. GetHashCode is not
            // overridden, so hashing stays by reference while equality is by value.
            CifSchemaInfo? objInfo = obj as CifSchemaInfo;
            if (null == objInfo)
                return false;
            // String == compares by value, so two instances built from separate native reads
            // compare equal when the contents match.
            return objInfo.m_schemaDate == this.m_schemaDate &&
                objInfo.m_dllVersionNo == this.m_dllVersionNo &&
                objInfo.m_exeName == this.m_exeName &&
                objInfo.m_versionName == this.m_versionName;
        }

        #endregion
    }
}
