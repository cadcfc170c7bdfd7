using System;
using System.Collections.Generic;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.DgnEC;
using Bentley.MstnPlatformNET;

namespace Bentley.RalmeNo.SDK
{
    /// <summary>
    /// The other half of <see cref="MSDgnFileInfo"/>: reads the CIF schemas stored in the active DGN.
    /// </summary>
    public partial class MSDgnFileInfo
    {
        /// <summary>
        /// Prefix of the names of the CIF schemas.
        /// </summary>
        private const String CifSchemaPrefix = "Bentley_Civil__";

        /// <summary>
        /// Gets the information about the CIF schemas in the active DGN (and, when asked, in its references).
        /// </summary>
        public CifDgnSchemaVersionInfo GetCurrentSchemaVersionInfo(Boolean includeReferences)
        {
            IDictionary<String, CifSchemaVersion> versions = new Dictionary<String, CifSchemaVersion>();
            DgnModel model = Session.Instance.GetActiveDgnModel();
            if (null != model)
            {
                ReferencedModelScopeOption scope = includeReferences ? ReferencedModelScopeOption.All : ReferencedModelScopeOption.None;
                foreach (String fullName in DgnECManager.Manager.DiscoverSchemasForModel(model, scope, false))
                {
                    // Full names read Name.MM.mm.
                    String[] parts = fullName.Split('.');
                    if (parts.Length != 3 || !parts[0].StartsWith(CifSchemaPrefix, StringComparison.Ordinal))
                        continue;
                    versions[parts[0]] = new CifSchemaVersion(Int32.Parse(parts[1]), Int32.Parse(parts[2]), 0, 0, SchemaStorage.Internal);
                }
            }
            return new CifDgnSchemaVersionInfo(versions);
        }
    }
}
