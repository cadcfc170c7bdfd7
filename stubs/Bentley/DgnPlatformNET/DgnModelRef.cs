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

        private static readonly System.Collections.Generic.Dictionary<ModelData, System.Runtime.InteropServices.GCHandle> natives =
            new System.Collections.Generic.Dictionary<ModelData, System.Runtime.InteropServices.GCHandle>();

        /// <summary>The handle native code knows this model by (the same for every reference to one model).</summary>
        public System.IntPtr GetNative()
        {
            System.Runtime.InteropServices.GCHandle handle;
            if (!natives.TryGetValue(RefData, out handle))
            {
                handle = System.Runtime.InteropServices.GCHandle.Alloc(RefData);
                natives.Add(RefData, handle);
            }
            return System.Runtime.InteropServices.GCHandle.ToIntPtr(handle);
        }
    }
}
