// Stand-in for the host's model settings (Bentley.DgnPlatformNET.ModelInfo): units.
using Bentley.Host;

namespace Bentley.DgnPlatformNET
{
    public class ModelInfo
    {
        private readonly ModelData data;

        internal ModelInfo(ModelData data)
        {
            this.data = data;
        }

        /// <summary>UORs in one master unit.</summary>
        public double UorPerMaster
        {
            get { return data.UorPerMaster; }
        }
    }
}
