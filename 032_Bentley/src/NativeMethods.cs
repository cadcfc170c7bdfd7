// The native interop class of this mixed-mode assembly: the native functions its water analysis, editor and handle
// code calls, declared without bodies (the native terrain engine is not in the tree).
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;
using Bentley.GeometryNET;
using Bentley.TerrainModel;

/// <summary>
/// Follows the same pattern as Module1: bodiless externs, each marked Unmanaged and PreserveSig and
/// freed of the per-call security stack walk. Being static, the class cannot be instantiated.
/// </summary>
internal static class NativeMethods
{
  /// <summary>
  /// Reads one double through a result item pointer, the same pointer type that
  /// ReleaseWaterAnalysisResultItem takes.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe double GetWaterVolume(Bentley.TerrainModel.WaterAnalysisResultItem* item);

  /// <summary>
  /// Reads one of three double settings on the analysis. Each of the three has a Set counterpart
  /// taking the same analysis pointer.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe double GetPondElevationTolerance(Bentley.TerrainModel.WaterAnalysis* analysis);

  /// <summary>
  /// The value goes by value with no managed range check, so a negative or zero tolerance reaches
  /// the native side unchanged.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void SetPondElevationTolerance(Bentley.TerrainModel.WaterAnalysis* analysis, double value);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe double GetPondVolumeTolerance(Bentley.TerrainModel.WaterAnalysis* analysis);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void SetPondVolumeTolerance(Bentley.TerrainModel.WaterAnalysis* analysis, double value);

  /// <summary>
  /// GetMinimumDepth and SetMinimumDepth follow the same get/set shape as the tolerances above.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe double GetMinimumDepth(Bentley.TerrainModel.WaterAnalysis* analysis);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void SetMinimumDepth(Bentley.TerrainModel.WaterAnalysis* analysis, double value);

  /// <summary>
  /// StartDynamics and EndDynamics take only the editor pointer and return nothing, so neither
  /// reports failure.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void StartDynamics(ITMEditor* editor);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void EndDynamics(ITMEditor* editor);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void ClearSelection(ITMEditor* editor);

  /// <summary>
  /// The selected type comes back as the native global DTMFeatureType, which managed code has to
  /// cast, and the user tag as a 64-bit long.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe global::DTMFeatureType GetSelectedFeatureType(ITMEditor* editor);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe long GetSelectedUserTag(ITMEditor* editor);

  /// <summary>
  /// Returns the nested enum ITMEditor.SelectionState as its underlying integer value.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe ITMEditor.SelectionState GetSelectionState(ITMEditor* editor);

  /// <summary>
  /// The edit calls from DeleteVertex through DeleteTrianglesByLine return plain ints rather than
  /// DTMStatusInt, so CheckForErrorStatus does not take them as they are.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe int DeleteVertex(ITMEditor* editor);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe int SwapLine(ITMEditor* editor);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe int DeleteLine(ITMEditor* editor);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe int DeleteFeature(ITMEditor* editor);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe int DeleteTriangle(ITMEditor* editor);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe int DeleteTrianglesByLine(ITMEditor* editor);

  /// <summary>
  /// Each Can function pairs by name with one of the int-returning edits above. It returns a bool
  /// through MarshalAs U1, so only the one byte a native bool sets is read.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  [return: MarshalAs(UnmanagedType.U1)]
  internal static extern unsafe bool CanDeleteVertex(ITMEditor* editor);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  [return: MarshalAs(UnmanagedType.U1)]
  internal static extern unsafe bool CanDeleteLine(ITMEditor* editor);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  [return: MarshalAs(UnmanagedType.U1)]
  internal static extern unsafe bool CanDeleteTriangle(ITMEditor* editor);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  [return: MarshalAs(UnmanagedType.U1)]
  internal static extern unsafe bool CanSwapLine(ITMEditor* editor);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  [return: MarshalAs(UnmanagedType.U1)]
  internal static extern unsafe bool CanDeleteTrianglesByLine(ITMEditor* editor);

  /// <summary>
  /// Forms a get/set pair on one flag, with both directions marshalled as one-byte bools.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  [return: MarshalAs(UnmanagedType.U1)]
  internal static extern unsafe bool GetCanDeleteInternalTriangles(ITMEditor* editor);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void SetCanDeleteInternalTriangles(ITMEditor* editor, [MarshalAs(UnmanagedType.U1)] bool value);

  /// <summary>
  /// The user tag is 64-bit, the same width the DTM calls use for tags.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe long GetUserTag(ITMEditor* editor);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void SetUserTag(ITMEditor* editor, long value);

  /// <summary>
  /// Has the same one-byte bool get/set shape as GetCanDeleteInternalTriangles.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  [return: MarshalAs(UnmanagedType.U1)]
  internal static extern unsafe bool GetUseRollback(ITMEditor* editor);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void SetUseRollback(ITMEditor* editor, [MarshalAs(UnmanagedType.U1)] bool value);

  /// <summary>
  /// Returns the point type as a plain int, so a caller casts it to whatever type it uses.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe int GetWaterAnalysisPointType(Bentley.TerrainModel.WaterAnalysisResultPoint* point);

  /// <summary>
  /// Returns void*, so the caller must cast it to the real geometry type before reading.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void* GetWaterAnalysisGeometry(Bentley.TerrainModel.WaterAnalysisResultGeometry* geometry);

  /// <summary>
  /// The full flag crosses as a one-byte bool; the depth below is a plain double.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  [return: MarshalAs(UnmanagedType.U1)]
  internal static extern unsafe bool GetWaterAnalysisPondIsFull(Bentley.TerrainModel.WaterAnalysisResultPond* pond);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe double GetWaterAnalysisPondDepth(Bentley.TerrainModel.WaterAnalysisResultPond* pond);

  /// <summary>
  /// Takes a NativeHandle pointer and returns nothing, so the call itself cannot report whether the
  /// release succeeded.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void ReleaseHandle(NativeHandle* handle);

  // Natives the other halves of the partial classes call (written with them; names are plain).

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void ReleaseWaterAnalysisResultItem(Bentley.TerrainModel.WaterAnalysisResultItem* item);

  /// <summary>
  /// Takes a DTM pointer and returns the WaterAnalysis pointer that the tolerance and depth
  /// accessors take; ReleaseWaterAnalysis takes that pointer.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe Bentley.TerrainModel.WaterAnalysis* CreateWaterAnalysis(BcDTM* dtm);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void ReleaseWaterAnalysis(Bentley.TerrainModel.WaterAnalysis* analysis);

  /// <summary>
  /// CreateEditor and ReleaseEditor form the same kind of pair for the ITMEditor pointer that every
  /// editor call here takes.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe ITMEditor* CreateEditor(BcDTM* dtm);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void ReleaseEditor(ITMEditor* editor);

  /// <summary>
  /// points and numPoints form an array-and-count pair that the declaration does not check.
  /// stopAtFeatures and the result both cross as one-byte bools.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  [return: MarshalAs(UnmanagedType.U1)]
  internal static extern unsafe bool SelectTrianglesByLine(ITMEditor* editor, DPoint3d* points, int numPoints, [MarshalAs(UnmanagedType.U1)] bool stopAtFeatures);

  /// <summary>
  /// The point goes by value and useZ as a one-byte bool. The bool return carries the native answer
  /// unchanged.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  [return: MarshalAs(UnmanagedType.U1)]
  internal static extern unsafe bool AddVertex(ITMEditor* editor, DPoint3d point, [MarshalAs(UnmanagedType.U1)] bool useZ);

  /// <summary>
  /// Shares the signature of AddVertex: a point by value plus a one-byte useZ flag.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  [return: MarshalAs(UnmanagedType.U1)]
  internal static extern unsafe bool MoveVertex(ITMEditor* editor, DPoint3d point, [MarshalAs(UnmanagedType.U1)] bool useZ);

}
