// The natives of NativeMethods, CifGeometryModel and NativeCppSDK4BehaviorsExportCAPI (see NativeClasses.cs),
// declared without bodies.
using System.Runtime.CompilerServices;
using System.Security;

internal static partial class NativeMethods
{
    /// <summary>
    /// MethodImplOptions.Unmanaged marks the body as native code rather than IL. PreserveSig hands
    /// back the native result unchanged instead of turning a failure code into an exception.
    /// SuppressUnmanagedCodeSecurity skips the runtime's permission stack walk on each call. Every
    /// declaration below carries this same attribute pair.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int ImportedEntity_getType(global::Bentley.Cif.GeometryModel.SDK.ImportedEntity* p0);

    /// <summary>
    /// The pointer crosses the boundary as is. Nothing on the managed side checks it for null or
    /// keeps its native object alive, so the caller must hold a valid ObjectCollectionBase for the
    /// whole call.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe bool ObjectCollectionBase_moveNext(global::Bentley.Cif.SDK.ObjectCollectionBase* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void ObjectCollectionBase_reset(global::Bentley.Cif.SDK.ObjectCollectionBase* p0);

}

internal static partial class CifGeometryModel
{
    /// <summary>
    /// This is the only member here that returns a managed array, and the only one not marked
    /// unsafe. The array's length, and whether it can be null, come from the native side.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern double[] GetExaggerationValues();

    /// <summary>
    /// The return type is an untyped void*, so the compiler cannot check which of the void*
    /// parameters of GetViewport, UpdateView or UpdateViewport it is later passed to.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void* GetActiveViewSet();

    /// <summary>
    /// The ViewInfo* taken here is the type GetViewInfo returns. Each of the four Get accessors at
    /// these lines has a matching Set below that takes the same pointer plus a value of the type
    /// the Get returns.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe bool GetDisplayGeometryFilters(global::Bentley.DgnPlatform.ViewInfo* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe bool GetDisplayPlanScaleFilters(global::Bentley.DgnPlatform.ViewInfo* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double GetExaggeration(global::Bentley.DgnPlatform.ViewInfo* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double GetPlanScaleFilterInterval(global::Bentley.DgnPlatform.ViewInfo* p0);

    /// <summary>
    /// This turns an int into a ViewInfo*. GetViewNumber takes a ViewInfo* and returns an int, so
    /// code can move between the pointer used by the filter and exaggeration accessors and the int
    /// used by the SetViewTo methods.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.DgnPlatform.ViewInfo* GetViewInfo(int p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int GetViewNumber(global::Bentley.DgnPlatform.ViewInfo* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void* GetViewport(void* p0, int p1);

    /// <summary>
    /// It takes nothing and returns nothing, so with PreserveSig the managed caller has no way to
    /// see whether the native work succeeded.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void InitializeExaggerratedViews();

    /// <summary>
    /// It has the same signature as ObjectCollectionBase_moveNext in NativeMethods. ResetCollection
    /// below likewise matches ObjectCollectionBase_reset.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe bool MoveNextInCollection(global::Bentley.Cif.SDK.ObjectCollectionBase* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void ResetCollection(global::Bentley.Cif.SDK.ObjectCollectionBase* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void SetDisplayGeometryFilters(global::Bentley.DgnPlatform.ViewInfo* p0, bool p1);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void SetDisplayPlanScaleFilters(global::Bentley.DgnPlatform.ViewInfo* p0, bool p1);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void SetExaggeration(global::Bentley.DgnPlatform.ViewInfo* p0, double p1);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void SetPlanScaleFilterInterval(global::Bentley.DgnPlatform.ViewInfo* p0, double p1);

    /// <summary>
    /// The int first argument here and in the three SetViewTo methods below has the same type that
    /// GetViewNumber returns.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void SetViewToLinearAssociatedSpace(int p0, ushort p1);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void SetViewToSchema(int p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void SetViewToSection(int p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void SetViewToSuperElevation(int p0);

    /// <summary>
    /// All nine parameters are named only p0 to p8, so named arguments give no help. Swapping two
    /// of the five bool arguments still compiles.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void UpdateView(void* p0, int p1, bool p2, global::Bentley.DgnPlatform.DgnDrawMode p3, int p4, bool p5, bool p6, bool p7, bool p8);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void UpdateViewport(void* p0, bool p1, bool p2);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void ValidateAllDisplayCaches();

}

internal static partial class NativeCppSDK4BehaviorsExportCAPI
{
    /// <summary>
    /// It takes and returns the same SlopeFormatter* type. The garbage collector never frees memory
    /// reached only through a raw pointer, so native memory behind it is released only by an
    /// explicit native call.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.Cif.GeometryModel.SDK.SlopeFormatter* CifSlopeFormatter_ctor(global::Bentley.Cif.GeometryModel.SDK.SlopeFormatter* p0);

    /// <summary>
    /// The pointer type matches what new_CifSlopeFormatter returns. The meaning of the int second
    /// argument is set by the native code.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void delete_CifSlopeFormatter(global::Bentley.Cif.GeometryModel.SDK.SlopeFormatter* p0, int p1);

    /// <summary>
    /// The int is the only input. The returned SlopeFormatter* is the type that
    /// CifSlopeFormatter_ctor and delete_CifSlopeFormatter accept.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.Cif.GeometryModel.SDK.SlopeFormatter* new_CifSlopeFormatter(int p0);

}
