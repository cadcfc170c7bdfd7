// Stand-in for the host's design file (Bentley.DgnPlatformNET.DgnFile), a view of the stand-in's DesignData.
using Bentley.Host;

namespace Bentley.DgnPlatformNET
{
    public class DgnFile
    {
        internal DgnFile(DesignData data)
        {
            Data = data;
        }

        internal DesignData Data { get; }

        /// <summary>The file's models, in file order.</summary>
        public System.Collections.Generic.IEnumerable<DgnModel> GetModels()
        {
            foreach (ModelData model in Data.Models)
                yield return new DgnModel(model);
        }

        public string GetFileName()
        {
            return Data.Path;
        }
    }
}
