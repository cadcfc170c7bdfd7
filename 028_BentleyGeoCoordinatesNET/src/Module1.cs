// The module class of this mixed-mode assembly: the native functions of the coordinate system engine its managed code
// calls, declared without bodies (the native engine is not in the tree).
using System.Runtime.CompilerServices;
using System.Security;
using Bentley.GeoCoordinates;

internal class Module1
{
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void BMap_Initialize(char* dataDirectory);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe Library* GeoCoordLib_GetLibrary();

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void GeoCoordLib_AddUserLibrary(Library* library, char* libPath, char* guiName);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe char* wcsncpy(char* destination, char* source, ulong count);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe cs_Unittab_* gw(int index);

  // Natives the other halves of the partial classes call (written with them; names are plain).
  // The key name of a library's coordinate system at an index; null past the last.
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe char* GeoCoordLib_GetMemberName(Library* library, int index);

  // Removes, replaces or adds a coordinate system of a user library; 0 on success.
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe int GeoCoordLib_DeleteMember(Library* library, char* keyName);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe int GeoCoordLib_ReplaceMember(Library* library, char* keyName, System.IntPtr gcsPeer);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe System.IntPtr GeoCoordLib_CopyMember(Library* library, char* keyName);
}
