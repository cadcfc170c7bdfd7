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
	}
}
