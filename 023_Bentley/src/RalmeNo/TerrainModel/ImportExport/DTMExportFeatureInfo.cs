using System.Runtime.InteropServices;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.TerrainModel.ImportExport
{
    /// <summary>
    /// The name and feature definition an exporter writes for one DTM feature (by its id).
    /// </summary>
    public class DTMExportFeatureInfo
    {
        public long DTMFeatureID { get; set; }

        public string FeatureName { get; set; }

        public string FeatureDefinition { get; set; }
    }

    /// <summary>
    /// Told of each feature a provider reads: its id, feature definition, name, description, feature
    /// type (as the DTMFeatureType number) and points.
    /// </summary>
    public delegate void DTMImportExportFeatureDelegate(long featureId, [MarshalAs(UnmanagedType.LPWStr)] string featureDefinition,
        [MarshalAs(UnmanagedType.LPWStr)] string featureName, [MarshalAs(UnmanagedType.LPWStr)] string description, int featureType,
        [MarshalAs(UnmanagedType.LPArray, SizeParamIndex = 6)] DPoint3d[] points, int numberOfPoints);
}
