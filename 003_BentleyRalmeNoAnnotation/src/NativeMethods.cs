// Natives of this mixed-mode assembly that the annotation wrappers call, declared without bodies (the native
// annotation engine is not in the tree): allocation of the native counterparts, their construction around the managed
// provider, and the provider's schema.
using System.Runtime.CompilerServices;
using System.Security;

namespace Bentley.RalmeNo.Annotation
{
  internal static unsafe class NativeMethods
  {
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern void* New(int size);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern void Delete(void* block, int size);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern void* Allocate(int size);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern void Free(void* block, int size);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern NativeAnnotationProvider* ConstructAnnotationProvider(NativeAnnotationProvider* native, AnnotationProvider provider);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern NativeAnnotationTargetProvider* ConstructAnnotationTargetProvider(NativeAnnotationTargetProvider* native, AnnotationTargetProvider provider);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern Bentley.ECN.ECSchema* GetSchema(Bentley.Cif.Annotation.AnnotationProvider* provider);
  }

  /// <summary>The native counterpart of an AnnotationProvider (a 32-byte native object calling back into it).</summary>
  internal struct NativeAnnotationProvider
  {
  }

  /// <summary>The native counterpart of an AnnotationTargetProvider (a 24-byte native object calling back into it).</summary>
  internal struct NativeAnnotationTargetProvider
  {
  }
}
