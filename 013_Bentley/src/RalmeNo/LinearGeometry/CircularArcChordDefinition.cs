// Whether an arc's chord-definition flag was already set on it (the geometry model's linear entity keeps such an
// arc's flag when it assigns the setting's). The flag is the native engine's, declared without a body below as the
// part's other natives.
using System;
using System.Runtime.CompilerServices;
using System.Security;
using Bentley.Cif.LinearGeometry;

namespace Bentley.RalmeNo.LinearGeometry
{
    public partial class CircularArc
    {
        public unsafe bool IsChordDefinedAlreadySet
        {
            get
            {
                var alreadySet = NativeChordDefinition.IsChordDefinedSet(GetUnmanaged());
                GC.KeepAlive(this);
                return alreadySet;
            }
        }
    }

    internal static class NativeChordDefinition
    {
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe bool IsChordDefinedSet(IBcLinearCircle* arc);
    }
}
