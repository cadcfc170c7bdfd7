// Stand-in for the host's native-pointer accessors of its managed wrappers (Bentley.DgnPlatformNET.SolidKernelEntity,
// NamedBoundary, NamedBoundaryGroup: GetNative…P(managed, allowNull)), for 005_BentleyRalmeNoDgn's Convert: the pointer
// is the handle native code knows the wrapper by (one per wrapper); a null wrapper gives null where allowed.
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace Bentley.DgnPlatformNET
{
    public partial class SolidKernelEntity
    {
        public static unsafe void* GetNativeISolidKernelEntityP(SolidKernelEntity managed, bool allowNull)
        {
            return NativeWrapperHandles.Of(managed, allowNull);
        }
    }

    public partial class NamedBoundary
    {
        public static unsafe void* GetNativeNamedBoundaryP(NamedBoundary managed, bool allowNull)
        {
            return NativeWrapperHandles.Of(managed, allowNull);
        }
    }

    /// <summary>A group of named boundaries.</summary>
    public class NamedBoundaryGroup
    {
        public static unsafe void* GetNativeNamedBoundaryGroupP(NamedBoundaryGroup managed, bool allowNull)
        {
            return NativeWrapperHandles.Of(managed, allowNull);
        }
    }

    internal static class NativeWrapperHandles
    {
        private static readonly Dictionary<object, GCHandle> handles = new Dictionary<object, GCHandle>();

        internal static unsafe void* Of(object managed, bool allowNull)
        {
            if (managed == null)
            {
                if (!allowNull)
                    throw new ArgumentNullException(nameof(managed));
                return null;
            }
            GCHandle handle;
            if (!handles.TryGetValue(managed, out handle))
            {
                handle = GCHandle.Alloc(managed);
                handles.Add(managed, handle);
            }
            return GCHandle.ToIntPtr(handle).ToPointer();
        }
    }
}
