// The interop class of this mixed-mode assembly: native functions its managed code calls, declared without bodies
// (the native terrain readers and writers are not in the tree).
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;

/// <summary>
/// Each method is extern with MethodImplOptions.Unmanaged, so its body is native code in the same
/// module. PreserveSig passes return values back unchanged, with no HRESULT-to-exception
/// translation. SuppressUnmanagedCodeSecurity skips the runtime's stack walk for unmanaged-code
/// permission on each call.
/// </summary>
internal static class _InteropMethods
{
  /// <summary>
  /// Takes the size along with the pointer. The Formats classes allocate their blocks with New at
  /// 16 bytes for the importer and exporter and at 8 for the converter.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void Delete(void* memory, ulong size);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void destructTerrainImporter(_TerrainImporter_Unmanaged* importer);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void destructTerrainExporter(_TerrainExporter_Unmanaged* exporter);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void destructImagePPConverter(Bentley.NativeValue8B* converter);

  /// <summary>
  /// Takes NativeValue8J*, not the _TerrainExporter_Unmanaged* used by the exporter's construct and
  /// export calls.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void SetTerrainExporter(Bentley.NativeValue8J* unmanaged, Bentley.TerrainModel.TerrainExporter* exporter);

  /// <summary>
  /// Preference blocks come back untyped as void* and are read or changed by passing that same
  /// pointer to the getFileUnit, getFileUnitString and setFileUnit2 calls.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void* getImporterPreferences(Bentley.NativeValue8K* importer);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void* getExporterPreferences(Bentley.NativeValue8J* exporter);

  /// <summary>
  /// Returned as a raw char*, so reading it as a managed string means copying up to its null
  /// terminator, as the Formats classes do with names and units.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe char* getFileUnitString1(void* preferences);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe char* getFileUnitString2(void* preferences);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe Bentley.TerrainModel.FileUnit getFileUnit1(void* preferences);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe Bentley.TerrainModel.FileUnit getFileUnit2(void* preferences);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void setFileUnit2(void* preferences, Bentley.TerrainModel.FileUnit value);

  /// <summary>
  /// Returns an untyped pointer that the calls ending in 3 take; ImagePPConverter asks for it again
  /// on each property read.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void* getStreamConverter(Bentley.NativeValue8B* converter);

  /// <summary>
  /// Width, height and pixel count come back as ulong, so values beyond int range need no
  /// conversion.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe ulong getWidth3(void* streamConverter);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe ulong getHeight3(void* streamConverter);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe ulong getNumberOfPixels3(void* streamConverter);

  // Natives the other halves of the partial classes call (written with them; names are plain).

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void* New(ulong size);

  /// <summary>
  /// Builds its object in the 16 bytes New returned, around the given native importer.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void constructTerrainImporter(_TerrainImporter_Unmanaged* unmanaged, Bentley.TerrainModel.TerrainImporter* importer);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void constructTerrainExporter(_TerrainExporter_Unmanaged* unmanaged);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void constructImagePPConverter(Bentley.NativeValue8B* unmanaged, char* fileName);

  /// <summary>
  /// The count is an int, and Terrains then queries indexes 0 through count - 1 with
  /// getTerrainInfo.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe int getTerrainCount(_TerrainImporter_Unmanaged* importer);

  /// <summary>
  /// Writes its results through the three pointers, which the caller aims at its own locals.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void getTerrainInfo(_TerrainImporter_Unmanaged* importer, int index, char** name, char** description, bool* hasDefinition);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe Bentley.GeoCoordinates.BaseGCS* getGCS(_TerrainImporter_Unmanaged* importer);

  /// <summary>
  /// Takes the managed IImporterCallback reference directly in this mixed-mode signature.
  /// Description and hasDefinition are written through pointers, and a null DTM means no such
  /// terrain.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe Bentley.TerrainModel.BcDTM* importTerrain(_TerrainImporter_Unmanaged* importer, char* name, Bentley.TerrainModelNET.Formats.IImporterCallback callback, char** description, bool* hasDefinition);

  /// <summary>
  /// Receives the optional callback once, before any addTerrain; WriteTerrains calls the callback's
  /// StartTerrain and EndTerrain itself.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void startExport(_TerrainExporter_Unmanaged* exporter, char* fileName, Bentley.TerrainModelNET.Formats.IFeatureInfoCallback callback);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void addTerrain(_TerrainExporter_Unmanaged* exporter, Bentley.TerrainModel.BcDTM* dtm, char* name, char* description);

  /// <summary>
  /// WriteTerrains treats a returned 0 as success and raises anything else as a DTMException.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe int endExport(_TerrainExporter_Unmanaged* exporter);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe Bentley.GeoCoordinates.BaseGCS* getGCS3(void* streamConverter);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe char* getUnits3(void* streamConverter);

  /// <summary>
  /// Receives the point limit as given, and a null return makes ImportDTM throw.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe Bentley.TerrainModel.BcDTM* importDTM3(void* streamConverter, ulong maxNumberOfPoints);
}
