using Bentley.DgnPlatformNET.Elements;

namespace Bentley.RalmeNo.Dgn
    {
    /// <summary>
    /// BIMRoad: A helper for a point cloud file.
    /// </summary>
    public class PointCloud
        {
        }
    /// <summary>
    /// BIMRoad: a helper.
    /// </summary>
    public class PointLabelType
        {
        }
   }
