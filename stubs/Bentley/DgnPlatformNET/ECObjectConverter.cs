// Stand-in for the host's converter of native EC objects to managed ones (Bentley.DgnPlatformNET.ECObjectConverter): the
// stand-in's native handles are GC handles of the managed object, so a native schema is the managed schema it holds.
using System;
using System.Runtime.InteropServices;
using Bentley.ECObjects.Schema;

namespace Bentley.DgnPlatformNET
{
    public static class ECObjectConverter
    {
        public static unsafe IECSchema Convert(Bentley.ECN.ECSchema* nativeSchema)
        {
            return nativeSchema == null ? null : (IECSchema)GCHandle.FromIntPtr((IntPtr)nativeSchema).Target;
        }
    }
}
