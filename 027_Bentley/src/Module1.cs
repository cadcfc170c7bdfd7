/*
 * Declares the native entry points that the reprojection settings code calls, plus three managed
 * functions that a native settings manager can call. The setters each fill one field of a native
 * ReprojectionSettings object. CreateSettingsFromInstance uses them to turn an EC settings
 * instance into that native object. ReprojectionSettingsECObjects uses the XAttribute traverse and
 * write calls, and the list count and item calls, to keep settings on models and to walk a
 * reference list. EditReferenceSettings and ApplyDefaultSettings only forward to the
 * ReprojectionSettingsECObjects singleton, so they share its cached default settings.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;
using Bentley.DgnPlatform;
using Bentley.ECObjects.Instance;
using Bentley.GeoCoordinates;
using Bentley.GeoCoordinatesNET;

/// <summary>
/// Static members only, with no state of their own. Because of SuppressUnmanagedCodeSecurity, the
/// externs run without the unmanaged-code permission stack walk.
/// </summary>
internal class Module1
{
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void delete(void* memory, ulong size);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void* @new(ulong size);

  /// <summary>
  /// Runs the native constructor in memory the caller has already allocated, and returns the built
  /// object.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe ReprojectionSettings* ConstructReprojectionSettings(ReprojectionSettings* settings);

  /// <summary>
  /// Each setter from here on writes one field of a native settings object. The bool parameters are
  /// marshalled as a single byte (U1).
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void SetStrokeTolerance(ReprojectionSettings* settings, double value);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void SetCellElementOption(ReprojectionSettings* settings, ReprojectionOption value);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void SetMultilineTextElementOption(ReprojectionSettings* settings, ReprojectionOption value);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void SetScaleText(ReprojectionSettings* settings, [MarshalAs(UnmanagedType.U1)] bool value);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void SetRotateText(ReprojectionSettings* settings, [MarshalAs(UnmanagedType.U1)] bool value);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void SetScaleCells(ReprojectionSettings* settings, [MarshalAs(UnmanagedType.U1)] bool value);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void SetRotateCells(ReprojectionSettings* settings, [MarshalAs(UnmanagedType.U1)] bool value);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void SetStrokeArcs(ReprojectionSettings* settings, ReprojectionOption value);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void SetStrokeEllipses(ReprojectionSettings* settings, ReprojectionOption value);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void SetStrokeCurves(ReprojectionSettings* settings, ReprojectionOption value);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void SetPostStrokeLinear(ReprojectionSettings* settings, [MarshalAs(UnmanagedType.U1)] bool value);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void SetReprojectElevation(ReprojectionSettings* settings, [MarshalAs(UnmanagedType.U1)] bool value);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe int hv(Bentley.GeoCoordinates.DgnGCS* dgnGCS, DgnModelRef* modelRef, [MarshalAs(UnmanagedType.U1)] bool primaryCoordSys, [MarshalAs(UnmanagedType.U1)] bool writeToFile, [MarshalAs(UnmanagedType.U1)] bool reprojectData, [MarshalAs(UnmanagedType.U1)] bool showProblems);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe double hx(Bentley.GeoCoordinates.DgnGCS* dgnGCS);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe int hy(Bentley.GeoCoordinates.DgnGCS* dgnGCS, double paperScale, DgnModelRef* modelRef);

  // The model's coordinate system (null when it has none).
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe Bentley.GeoCoordinates.DgnGCS* DgnGCSFromModel(DgnModelRef* modelRef, [MarshalAs(UnmanagedType.U1)] bool primaryCoordSys);

  // Hands each EC instance stored as an XAttribute on the model to the callback, until it returns true.
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void TraverseECXAttributes(DgnModelRef* modelRef, Func<IECInstance, IntPtr, object, bool> callback, object userObj);

  // Stores the EC instance as an XAttribute on the model (replacing one of its class); 0 on success.
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe int WriteECXAttribute(DgnModelRef* modelRef, IECInstance instance);

  /// <summary>
  /// Valid item indices run from 0 to count - 1, which is the range EditRefReprojectionSettings
  /// walks.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe int GetModelRefListCount(DgnModelRefList* modelRefList);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe DgnModelRef* GetModelRefListItem(DgnModelRefList* modelRefList, int index);

  /// <summary>
  /// Returns the built object as the settings interface pointer. It returns null when any property
  /// cannot be read or converted.
  /// </summary>
  internal static unsafe IGeoCoordinateReprojectionSettings* CreateSettingsFromInstance(ReprojectionSettingsManager* manager, IECInstance ecSettings)
  {
    // Raw memory for the object. Here it is released with the same size only when the constructor
    // throws.
    ReprojectionSettings* memory = (ReprojectionSettings*) Module1.@new(48UL);
    ReprojectionSettings* settings;
    try
    {
      // A null allocation gives a null settings pointer, and the constructor is not called.
      settings = memory != null ? Module1.ConstructReprojectionSettings(memory) : (ReprojectionSettings*) null;
    }
    catch
    {
      // The object was never built, so only the memory is given back before the exception
      // propagates.
      Module1.delete(memory, 48UL);
      throw;
    }
    try
    {
      // NativeValue is unboxed straight to double. A StrokeTolerance held as any other type
      // throws, and the method returns null.
      Module1.SetStrokeTolerance(settings, (double) ecSettings["StrokeTolerance"].NativeValue);
      // Option properties are stored as integers and cast to ReprojectionOption unchanged.
      Module1.SetCellElementOption(settings, (ReprojectionOption) ecSettings["CellElements"].IntValue);
      Module1.SetMultilineTextElementOption(settings, (ReprojectionOption) ecSettings["MultilineTextElements"].IntValue);
      // The flags are integers too: any nonzero value (1, or -1) means true, and 0 means false.
      Module1.SetScaleText(settings, ecSettings["ScaleText"].IntValue != 0);
      Module1.SetRotateText(settings, ecSettings["RotateText"].IntValue != 0);
      Module1.SetScaleCells(settings, ecSettings["ScaleCells"].IntValue != 0);
      Module1.SetRotateCells(settings, ecSettings["RotateCells"].IntValue != 0);
      Module1.SetStrokeArcs(settings, (ReprojectionOption) ecSettings["StrokeArcs"].IntValue);
      Module1.SetStrokeEllipses(settings, (ReprojectionOption) ecSettings["StrokeEllipses"].IntValue);
      Module1.SetStrokeCurves(settings, (ReprojectionOption) ecSettings["StrokeCurves"].IntValue);
      Module1.SetPostStrokeLinear(settings, ecSettings["PostStrokeLinear"].IntValue != 0);
      Module1.SetReprojectElevation(settings, ecSettings["ReprojectElevation"].IntValue != 0);
    }
    catch (Exception)
    {
      // Reached when a property is missing or holds the wrong type in any of the lines above.
      return (IGeoCoordinateReprojectionSettings*) null;
    }
    return (IGeoCoordinateReprojectionSettings*) settings;
  }

  internal static unsafe int EditReferenceSettings(ReprojectionSettingsManager* manager, DgnModelRefList* modelRefList)
  {
    // Returns the singleton's result: 0 when the dialog was accepted and its settings applied to
    // each reference, 1 when it was cancelled.
    return ReprojectionSettingsECObjects.Instance.EditRefReprojectionSettings(modelRefList);
  }

  internal static unsafe int ApplyDefaultSettings(ReprojectionSettingsManager* manager, DgnModelRef* modelRef)
  {
    ReprojectionSettingsECObjects instance = ReprojectionSettingsECObjects.Instance;
    // The default settings are read from their file on first use, or created, and then cached.
    // Nothing is written when the attachment already has equal settings, so 0 can also mean
    // unchanged; any other result comes from WriteECXAttribute.
    return instance.PutSettingsOnAttachment(modelRef, instance.GetDefaultReferenceSettingsInstance());
  }
}
