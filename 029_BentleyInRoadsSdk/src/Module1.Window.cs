// The module class's native for the cross-section windows (CrossSection.GetWindow), declared without a body (the native SDK is not in the tree).
using System.Runtime.CompilerServices;
using System.Security;

internal static partial class Module1
{
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int scadSDK_xsectionGetWindow(int p0, int p1, double* p2);
}
