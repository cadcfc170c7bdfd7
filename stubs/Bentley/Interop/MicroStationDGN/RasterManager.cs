// The host's COM interop declaration Bentley.Interop.MicroStationDGN.RasterManager, as 100_Bentley declares it (its copy
// leaves 100's build; the Bentley stand-in compiles it once, without the TypeIdentifier marker of an embedded copy, for every part).
using System;
using System.Collections;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Bentley.Interop.MicroStationDGN
{
	[Guid("9C663BC7-BC9D-4d4e-AE6D-7294B7DAFF1C")]
	[ComImport]
	public interface RasterManager
	{
		Rasters Rasters
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}
	}
}
