// The host's COM interop declaration Bentley.Interop.MicroStationDGN.Rasters, as 100_Bentley declares it (its copy
// leaves 100's build; the Bentley stand-in compiles it once, without the TypeIdentifier marker of an embedded copy, for every part).
using System;
using System.Collections;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Bentley.Interop.MicroStationDGN
{
	[Guid("5753A290-5C73-48c1-8C55-C2875EB63CDE")]
	[ComImport]
	public interface Rasters : IEnumerable
	{
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(-4)]
		[return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=1.0.5000.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
		new IEnumerator GetEnumerator();

		// Attaching, listing and detaching (added for the parts that call them).
		/// <summary>The raster at this 1-based position.</summary>
		Raster this[int Index] { get; }
		int Count { get; }
		Raster Attach(string FileName, byte TransparencyLevel, MsdAttachMode AttachMode, MsdFileAccessMode AccessMode, string Description, string LogicalName);
		/// <summary>Detaches the selected rasters.</summary>
		void Detach();
		/// <summary>The raster's element in the active model; an error when it is no longer attached.</summary>
		_Element GetElementFromRaster(Raster Raster);
	}
}
