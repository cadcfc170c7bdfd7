// The module class of this mixed-mode assembly: the native functions its managed code calls, declared without bodies
// (the native regression engine is not in the tree).
using System.Runtime.CompilerServices;
using System.Security;
using Bentley.Cif.LinearGeometry.Regression.Horizontal;

internal class Module1
{
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void delete(void* native, ulong size);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void ReleaseElement(void* element);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe ulong GetNumPerturbs(IFirstElement* element);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe ulong GetNumPerturbs(IMidElement* element);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe ulong GetNumFixes(IMidElement* element);
}
