// The native the facade's Alignment.KeyStationSetList calls, declared without a body like the rest of Module1.
using System.Runtime.CompilerServices;
using System.Security;

internal partial class Module1
{
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.Cif.SDK.NativeKeyStationListCollection* Alignment_GetKeyStationLists(global::Bentley.Cif.GeometryModel.SDK.Alignment* alignment);
}
