// The module class of this mixed-mode assembly: native functions its managed code calls, declared without bodies
// (the native terrain readers and writers are not in the tree).
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;

/// <summary>
/// Declares the native entry points that the managed terrain-format wrappers call. They create
/// importers and exporters for several terrain file formats, read and write their option values and
/// LandXML header strings, import chosen lidar classifications into a terrain model, export to MX
/// files, and release native handles, buffers and records. Each method is extern with no managed
/// body, so a call passes raw pointers straight to native code, and any managed memory behind those
/// pointers must stay pinned for the call. Getters return native WString pointers, and
/// GetWStringChars exposes their characters.
/// </summary>
internal static class Module1
{
  /// <summary>
  /// The two MethodImpl flags send each call here straight to native code and return its value as
  /// is, with no HRESULT check. SuppressUnmanagedCodeSecurity skips the code-access-security stack
  /// walk. Options come back by value, so a change to the returned value reaches the importer only
  /// when it is passed back to SetLandXMLImporterOptions.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe Bentley.TerrainModel.LandXMLOptions GetLandXMLImporterOptions(Bentley.TerrainModel.LandXMLImporter* importer);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void SetLandXMLImporterOptions(Bentley.TerrainModel.LandXMLImporter* importer, Bentley.TerrainModel.LandXMLOptions options);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe Bentley.TerrainModel.LandXMLOptions GetLandXMLExporterOptions(Bentley.TerrainModel.LandXMLExporter* exporter);

  /// <summary>
  /// Pairs with GetLandXMLExporterOptions in the same way: read the value, change it, then hand the
  /// whole value back.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void SetLandXMLExporterOptions(Bentley.TerrainModel.LandXMLExporter* exporter, Bentley.TerrainModel.LandXMLOptions options);

  /// <summary>
  /// TwelvedXML options follow the same get-change-set round trip as the LandXML importer options.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe Bentley.TerrainModel.TwelvedXMLOptions GetTwelvedXMLImporterOptions(Bentley.TerrainModel.TwelvedXMLImporter* importer);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void SetTwelvedXMLImporterOptions(Bentley.TerrainModel.TwelvedXMLImporter* importer, Bentley.TerrainModel.TwelvedXMLOptions options);

  /// <summary>
  /// Returns a native WString pointer, not a managed string. Its characters are reached through
  /// GetWStringChars.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe Bentley.WString* GetLandXMLExporterApplicationName(Bentley.TerrainModel.LandXMLExporter* exporter);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe Bentley.WString* GetLandXMLExporterVersion(Bentley.TerrainModel.LandXMLExporter* exporter);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe Bentley.WString* GetLandXMLExporterProjectName(Bentley.TerrainModel.LandXMLExporter* exporter);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe Bentley.WString* GetLandXMLExporterProjectDescription(Bentley.TerrainModel.LandXMLExporter* exporter);

  /// <summary>
  /// The result points at 16-bit C# char units, so the native text must be UTF-16 to read
  /// correctly.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe char* GetWStringChars(Bentley.WString* value);

  /// <summary>
  /// Nothing is returned, so the managed side gets no sign of whether the release took place.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void ReleaseNativeHandle(Bentley.NativeHandle* handle);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void ReleaseNativeBuffer(Bentley.Bstdcxx.NativeBuffer24F* buffer);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void FreeFeatureCallbackHandle(NativeRecord8A* record);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void FreeImporterCallbackHandle(NativeRecord8B* record);

  // Natives the other halves of the partial classes and the setters call (written with them; names are plain).

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void SetLandXMLExporterApplicationName(Bentley.TerrainModel.LandXMLExporter* exporter, char* value);

  /// <summary>
  /// value points into managed or stack memory, so the caller pins the string, for example with
  /// fixed, for the length of the call. The same holds for the other string setters here.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void SetLandXMLExporterVersion(Bentley.TerrainModel.LandXMLExporter* exporter, char* value);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void SetLandXMLExporterProjectName(Bentley.TerrainModel.LandXMLExporter* exporter, char* value);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void SetLandXMLExporterProjectDescription(Bentley.TerrainModel.LandXMLExporter* exporter, char* value);

  /// <summary>
  /// Importers are built from a file name passed as a pinned char pointer. The result is a raw
  /// native pointer that the managed wrapper holds.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe Bentley.TerrainModel.InroadsImporter* CreateInroadsImporter(char* fileName);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe Bentley.TerrainModel.LandXMLImporter* CreateLandXMLImporter(char* fileName);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe Bentley.TerrainModel.MXFilImporter* CreateMXFilImporter(char* fileName);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe Bentley.TerrainModel.TwelvedXMLImporter* CreateTwelvedXMLImporter(char* fileName);

  /// <summary>
  /// A lidar importer can report the point count of a classification code through
  /// GetLidarClassificationCount before ImportLidarClassifications builds a model from the chosen
  /// codes.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe Bentley.TerrainModel.LidarImporter* CreateLidarImporter(char* fileName);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe ulong GetLidarClassificationCount(Bentley.TerrainModel.LidarImporter* importer, int classification);

  /// <summary>
  /// classifications must point at count ints. For example, importing codes 2 and 6 passes a pinned
  /// two-element int array and count 2, and the native side returns a BcDTM pointer.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe Bentley.TerrainModel.BcDTM* ImportLidarClassifications(Bentley.TerrainModel.LidarImporter* importer, int* classifications, int count);

  /// <summary>
  /// Exporters take no file name when created, unlike importers. The target name goes with the
  /// export call itself, as in ExportMXFilString.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe Bentley.TerrainModel.InroadsExporter* CreateInroadsExporter();

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe Bentley.TerrainModel.LandXMLExporter* CreateLandXMLExporter();

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe Bentley.TerrainModel.MXFilExporter* CreateMXFilExporter();

  /// <summary>
  /// allowOverwrite crosses as a single byte (U1) rather than the default four-byte Win32 BOOL.
  /// Each string argument is a pinned char pointer, and the int result comes back unchanged.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe int ExportMXFilString(Bentley.TerrainModel.MXFilExporter* exporter, char* fileName, char* modelName, char* stringName, Bentley.TerrainModel.BcDTM* dtm, [MarshalAs(UnmanagedType.U1)] bool allowOverwrite);
}
