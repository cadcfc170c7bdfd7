using Bentley.Cif.SDK;
using System;

#nullable enable

namespace Bentley.RalmeNo.SDK
{
    /// <summary>
    /// Immutable class which provides CIF schema version.
    /// </summary>
    public class CifSchemaVersion
    {
        #region Fields

        private Int32 m_major;
        private Int32 m_minor;
        private Int32 m_revision;
        private Int32 m_subRevision;
        private SchemaStorage m_storage;
        private CifSchemaInfo m_schemaInfo;

        #endregion

        #region Methods

        /// <summary>
        /// Converts managed <see cref="SchemaStorage"/> to native <see cref="Bentley.Cif.SDK.SchemaStorage"/>.
        /// </summary>
        /// <param name="storage">Managed <see cref="SchemaStorage"/>.</param>
        /// <returns>Native <see cref="Bentley.Cif.SDK.SchemaStorage"/>.</returns>
        private static Bentley.Cif.SDK.SchemaStorage GetFromManaged(SchemaStorage storage)
        {
            // Any managed value other than Internal, including an undefined cast value, maps to
            // External.
            if (storage == SchemaStorage.Internal)
                return Bentley.Cif.SDK.SchemaStorage.Internal;
            return Bentley.Cif.SDK.SchemaStorage.External;
        }

        /// <summary>
        /// Converts native <see cref="Bentley.Cif.SDK.CifSchemaVersion"/> to managed <see cref="CifSchemaVersion"/>.
        /// </summary>
        /// <param name="native">Native <see cref="Bentley.Cif.SDK.CifSchemaVersion"/> instance.</param>
        /// <returns>Managed <see cref="CifSchemaVersion"/> instance.</returns>
        public static unsafe CifSchemaVersion GetFromNative(Bentley.Cif.SDK.CifSchemaVersion* native)
        {
            // The native schema info is read only when the native version says it is non-empty;
            // otherwise the shared empty info is used without touching that native field.
            CifSchemaInfo schemaInfo = native->IsEmpty() ? CifSchemaInfo.Empty : CifSchemaInfo.GetFromNative(&native->schemaInfo);
            SchemaStorage storage = GetFromNative(native->storage);
            return new CifSchemaVersion(native->major,
                native->minor,
                native->revision,
                native->subRevision,
                storage,
                schemaInfo);
        }

        /// <summary>
        /// Converts native <see cref="Bentley.Cif.SDK.SchemaStorage"/> to managed <see cref="SchemaStorage"/>.
        /// </summary>
        /// <param name="storage">Native <see cref="Bentley.Cif.SDK.SchemaStorage"/></param>
        /// <returns>Managed <see cref="SchemaStorage"/>.</returns>
        private static SchemaStorage GetFromNative(Bentley.Cif.SDK.SchemaStorage storage)
        {
            // Any native value other than Internal maps to External, which is also the storage
            // used by Empty.
            if (storage == Bentley.Cif.SDK.SchemaStorage.Internal)
                return SchemaStorage.Internal;
            return SchemaStorage.External;
        }

        #endregion

        #region Constructors

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="major">Major part of CIF version</param>
        /// <param name="minor">Minor part of CIF version.</param>
        /// <param name="revision">CIF version revision part.</param>
        /// <param name="subRevision">CIF version subrevision part.</param>
        /// <param name="storage">Schema storage.</param>
        public CifSchemaVersion(Int32 major, Int32 minor, Int32 revision, Int32 subRevision, SchemaStorage storage) : this(major, minor, revision, subRevision, storage, CifSchemaInfo.Empty) { }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="major">Major part of CIF version</param>
        /// <param name="minor">Minor part of CIF version.</param>
        /// <param name="revision">CIF version revision part.</param>
        /// <param name="subRevision">CIF version subrevision part.</param>
        /// <param name="storage">Schema storage.</param>
        /// <param name="schemaInfo">Schema information.</param>
        private CifSchemaVersion(Int32 major, Int32 minor, Int32 revision, Int32 subRevision, SchemaStorage storage, CifSchemaInfo schemaInfo)
        {
            m_major = major;
            m_minor = minor;
            m_revision = revision;
            m_subRevision = subRevision;
            m_storage = storage;
            m_schemaInfo = schemaInfo;
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets the major part of CIF version.
        /// </summary>
        public Int32 Major { get { return m_major; } }
        /// <summary>
        /// Gets the minor part of CIF version.
        /// </summary>
        public Int32 Minor { get { return m_minor; } }
        /// <summary>
        /// Gets the revision part of CIF version.
        /// </summary>
        public Int32 Revision { get { return m_revision; } }
        /// <summary>
        /// Gets the subrevision part of CIF version.
        /// </summary>
        public Int32 Subrevision { get { return m_subRevision; } }
        /// <summary>
        /// Gets the schema storage.
        /// </summary>
        public SchemaStorage Storage { get { return m_storage; } }
        /// <summary>
        /// Gets the schema information.
        /// </summary>
        public CifSchemaInfo SchemaInfo { get { return m_schemaInfo; } }
        /// <summary>
        /// Gets the empty instance of the <see cref="CifSchemaVersion"/> class.
        /// </summary>
        public static CifSchemaVersion Empty
        {
            get
            {
                return new CifSchemaVersion(0, 0, 0, 0, SchemaStorage.External, CifSchemaInfo.Empty);
            }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Methods to check whether CifSchemaVersion is <see cref="Empty"/>.
        /// </summary>
        public Boolean IsEmpty()
        {
            // Equals is not overridden here, so the values are compared one by one against those
            // used by Empty.
            return m_major == 0 && m_minor == 0 && m_revision == 0 && m_subRevision == 0
                && m_storage == SchemaStorage.External && m_schemaInfo.Equals(CifSchemaInfo.Empty);
        }

        #endregion

        #region Overrided Methods

        /// <summary>
        /// Overrided <see cref="Object.GetHashCode()"/> method.
        /// </summary>
        public override Int32 GetHashCode()
        {
            // Revision, subrevision and schema info are left out, so versions differing only there
            // share a hash. Each factor is offset by one so a zero part does not turn the product
            // to zero. For example External storage as 1 with version 2.3 gives (1+1)*(3+1)*(2+1)
            // = 24.
            return ((Int32)m_storage + 1) * (m_minor + 1) * (m_major + 1);
        }

        #endregion
    }
}
