// The host's COM interop declaration Bentley.Interop.MicroStationDGN.Raster, as 100_Bentley declares it (its copy
// leaves 100's build; the Bentley stand-in compiles it once, without the TypeIdentifier marker of an embedded copy, for every part).
using System;
using System.Collections;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Bentley.Interop.MicroStationDGN
{
	[Guid("480AE1AA-4219-4a4a-BA3B-695B7F35FCAD")]
	[ComImport]
	public interface Raster
	{
		RasterInformation RasterInformation
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		// Selection, placement and clipping (added for the parts that call them).
		RasterExtendedInformation ExtendedInformation { get; }
		RasterGeoReferenceInformation GeoReferenceInformation { get; }
		/// <summary>The clip shape set on the raster; null when it is not clipped.</summary>
		VertexList ClipBoundary { get; }
		void SetClipBoundary(_Element ClipElement, MsdReferenceSystem ReferenceSystem);
	}
}
