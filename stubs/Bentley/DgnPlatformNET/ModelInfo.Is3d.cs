// Stand-in for the host's ModelInfo.Is3d (Bentley.DgnPlatformNET.ModelInfo), for 194_ORDGeotechnicalTools: whether the
// model is a 3D model.
namespace Bentley.DgnPlatformNET
{
    public partial class ModelInfo
    {
        public bool Is3d
        {
            get { return data.Is3D; }
        }
    }
}
