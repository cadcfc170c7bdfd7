// Stand-in for the host geometry library's indexed mesh (Bentley.GeometryNET.PolyfaceHeader).

namespace Bentley.GeometryNET
{
    public class PolyfaceHeader
    {
        /// <summary>The mesh a native handle stands for (the stand-in's handles are GC handles of the managed object).</summary>
        public static PolyfaceHeader CreateFromNative(System.IntPtr native)
        {
            return native == System.IntPtr.Zero ? null : (PolyfaceHeader)System.Runtime.InteropServices.GCHandle.FromIntPtr(native).Target;
        }
    }
}
