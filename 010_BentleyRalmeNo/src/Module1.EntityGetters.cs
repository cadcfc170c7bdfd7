// The natives the generator halves of the facade call (Generators.cs, GeometryHelper.cs, EntityMembers.cs), declared without bodies like the rest of Module1
// (those of StationFormatSettings.Native.cs and CivilSDK.cs are in Module1.Natives.cs).
using System.Runtime.CompilerServices;
using System.Security;

internal partial class Module1
{
    /// <summary>
    /// Takes a native GeometricModel and returns an AlignmentAdaptor pointer, the type
    /// AlignmentCollectionWrapper_GetCurrent reads managed Alignments from and
    /// AlignmentCollectionWrapper_Release takes.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.Cif.SDK.AlignmentAdaptor* GeometricModel_GetAlignments(global::Bentley.Cif.GeometryModel.SDK.GeometricModel* model);

    /// <summary>
    /// Same signature as GeometricModel_GetAlignments, so the two differ only in the native called.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.Cif.SDK.AlignmentAdaptor* GeometricModel_GetNamedAlignments(global::Bentley.Cif.GeometryModel.SDK.GeometricModel* model);

    /// <summary>
    /// Returns a NativeCantCollection pointer for a whole GeometricModel, the type
    /// CantCollectionBase_GetCurrent and CantCollectionBase_Release take.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.Cif.SDK.NativeCantCollection* GeometricModel_GetCants(global::Bentley.Cif.GeometryModel.SDK.GeometricModel* model);

    /// <summary>
    /// Returns the same NativeCantCollection pointer type for a single native Alignment.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.Cif.SDK.NativeCantCollection* Alignment_GetCants(global::Bentley.Cif.GeometryModel.SDK.Alignment* alignment);

    /// <summary>
    /// Returns a managed XSCutPoint array directly, with no collection pointer to step through or
    /// release; it takes a model reference as IntPtr, a distance along, left and right widths, a
    /// left offset, an int feature selector and an array of secondary alignment names.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.RalmeNo.GeometryModel.SDK.XSCutPoint[] Alignment_GetXSCutPoints(global::Bentley.Cif.GeometryModel.SDK.Alignment* alignment, System.IntPtr modelRef, double distAlong, double leftWidth, double rightWidth, double leftOffset, int whichFeatures, string[] namedSecondaryAlignments);

    /// <summary>
    /// Returns a NativeCantCollection pointer for a native Cant, the same type the model and
    /// alignment cant getters return.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.Cif.SDK.NativeCantCollection* Cant_GetProjectedCants(global::Bentley.Cif.GeometryModel.SDK.Cant* cant);

    /// <summary>
    /// Returns a NativeCantStationPointCollection pointer, the type
    /// CantStationPointCollectionBase_GetCurrent reads and CantStationPointCollectionBase_Release
    /// takes.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.Cif.SDK.NativeCantStationPointCollection* Cant_GetStationPoints(global::Bentley.Cif.GeometryModel.SDK.Cant* cant);

    /// <summary>
    /// Called by GeometryHelper.GetStationFromDistanceAlong, which passes the alignment's native
    /// pointer and keeps the managed alignment alive with GC.KeepAlive until this returns; the
    /// station text comes back as a managed string.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe string GeometryHelper_GetStationFromDistanceAlong(global::Bentley.Cif.GeometryModel.SDK.Alignment* alignment, double distanceAlong);

    /// <summary>
    /// Called by GeometryHelper.GetStation with the DPoint3d passed by value; the double it returns
    /// is handed on to GeometryHelper.GetStationFromDistanceAlong as the distance along.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double GeometryHelper_ProjectPointOnAlignment(global::Bentley.Cif.GeometryModel.SDK.Alignment* alignment, global::Bentley.GeometryNET.DPoint3d point);

    /// <summary>
    /// Returns a managed string from a native ConsensusItem, the pointer type btv also takes.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe string NamedModelEntity_GetName(global::Bentley.Cif.SDK.ConsensusItem* item);

    /// <summary>
    /// Returns a managed string from a native FeaturizedConsensusItem, the type bth, btm and btn
    /// read.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe string FeaturizedModelEntity_GetFeatureName(global::Bentley.Cif.GeometryModel.SDK.FeaturizedConsensusItem* item);

    /// <summary>
    /// Returns a managed string from a native StationEquation, the type byl and bym read.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe string StationEquation_GetName(global::Bentley.Cif.GeometryModel.SDK.StationEquation* equation);

    /// <summary>
    /// Returns a native IBcLinearEl pointer; Alignment_GetBaseLinearGeometry has the same
    /// signature, so only the native called tells them apart.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.Cif.LinearGeometry.IBcLinearEl* Alignment_GetLinearGeometry(global::Bentley.Cif.GeometryModel.SDK.Alignment* alignment);

    /// <summary>
    /// Same signature as Alignment_GetLinearGeometry.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.Cif.LinearGeometry.IBcLinearEl* Alignment_GetBaseLinearGeometry(global::Bentley.Cif.GeometryModel.SDK.Alignment* alignment);

    /// <summary>
    /// Returns a native Stationing pointer, the type Stationing_GetStationEquations and the
    /// Stationing reads bzj, bzl and bzm take.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.Cif.GeometryModel.SDK.Stationing* Alignment_GetStationing(global::Bentley.Cif.GeometryModel.SDK.Alignment* alignment);

    /// <summary>
    /// Returns a TerrainSurfaceCollection pointer, the type TerrainSurfaceAdaptorBase_GetCurrent
    /// reads and TerrainSurfaceAdaptorBase_Release takes.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.Cif.SDK.TerrainSurfaceCollection* GeometricModel_GetTerrainSurfaces(global::Bentley.Cif.GeometryModel.SDK.GeometricModel* model);

    /// <summary>
    /// Returns a PointEntity2dCollection pointer, the type PointEntity2dAdaptorBase_GetCurrent
    /// reads and PointEntity2dAdaptorBase_Release takes.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.Cif.SDK.PointEntity2dCollection* GeometricModel_GetPointEntities2d(global::Bentley.Cif.GeometryModel.SDK.GeometricModel* model);

    /// <summary>
    /// Returns a bare IntPtr rather than a typed pointer, so nothing in the declaration tells a
    /// caller what the handle refers to.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe System.IntPtr TerrainSurface_GetDTMHandle(global::Bentley.Cif.GeometryModel.SDK.TerrainSurface* surface);

    /// <summary>
    /// Returns a NativeStationEquationCollection pointer, the type
    /// StationEquationCollectionBase_GetCurrent reads and StationEquationCollectionBase_Release
    /// takes.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.Cif.SDK.NativeStationEquationCollection* Stationing_GetStationEquations(global::Bentley.Cif.GeometryModel.SDK.Stationing* stationing);
}
