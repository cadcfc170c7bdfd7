// Stand-in for the host's model reference (Bentley.DgnPlatformNET.DgnModelRef): what an element is located or selected
// in; the stand-in's models are their own model references (DgnModel derives from it).
using Bentley.Host;

namespace Bentley.DgnPlatformNET
{
    public class DgnModelRef
    {
        internal DgnModelRef(ModelData data)
        {
            RefData = data;
        }

        internal ModelData RefData { get; }
    }
}
