// Stand-in for the civil engine's Bentley.RalmeNo.GeometryModel.SDK.Edit.FeatureDefinitionManager: the feature
// definitions (named by their path, e.g. "Alignment\Centerline") of a feature type that the connection's project
// standards define. The civil standards are the engine's and the host's design files hold none, so none is found.
using System.Collections.Generic;
using Bentley.RalmeNo.SDK.Edit;

namespace Bentley.RalmeNo.GeometryModel.SDK.Edit
{
    public sealed class FeatureDefinitionManager
    {
        private static readonly FeatureDefinitionManager s_instance = new FeatureDefinitionManager();

        private FeatureDefinitionManager()
        {
        }

        public static FeatureDefinitionManager Instance
        {
            get { return s_instance; }
        }

        public IEnumerable<string> GetFeatureDefinitions(ConsensusConnectionEdit connection, string featureType)
        {
            // The definitions are kept by the engine with the connection's geometric models; the host's files hold none.
            List<string> names = new List<string>();
            return names;
        }
    }
}
