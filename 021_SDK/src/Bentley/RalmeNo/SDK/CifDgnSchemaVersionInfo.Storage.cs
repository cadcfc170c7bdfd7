using System;
using System.Collections.Generic;
using System.Linq;

namespace Bentley.RalmeNo.SDK
{
    /// <summary>
    /// The other half of <see cref="CifDgnSchemaVersionInfo"/>: built from the versions of the CIF schemas a DGN holds.
    /// </summary>
    public partial class CifDgnSchemaVersionInfo
    {
        /// <summary>
        /// No schema gives <see cref="CifSchemaState.NoSchemas"/>; schemas all of one version give
        /// <see cref="CifSchemaState.SingleVersion"/> and that version; otherwise <see cref="CifSchemaState.MultipleVersions"/>.
        /// </summary>
        internal CifDgnSchemaVersionInfo(IDictionary<String, CifSchemaVersion> dgnSchemaVersions)
        {
            m_dgnSchemaVersions = dgnSchemaVersions;
            if (0 == dgnSchemaVersions.Count)
            {
                m_cifSchemaState = CifSchemaState.NoSchemas;
                return;
            }
            CifSchemaVersion first = dgnSchemaVersions.Values.First();
            if (dgnSchemaVersions.Values.All(v => v.Major == first.Major && v.Minor == first.Minor && v.Revision == first.Revision
                && v.Subrevision == first.Subrevision && v.Storage == first.Storage))
            {
                m_cifSchemaState = CifSchemaState.SingleVersion;
                m_singleVersionInfo = first;
            }
            else
            {
                m_cifSchemaState = CifSchemaState.MultipleVersions;
            }
        }
    }
}
