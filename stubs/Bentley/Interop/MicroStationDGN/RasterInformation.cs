// The host's COM interop declaration Bentley.Interop.MicroStationDGN.RasterInformation, as 100_Bentley declares it (its copy
// leaves 100's build; the Bentley stand-in compiles it once, without the TypeIdentifier marker of an embedded copy, for every part).
using System;
using System.Collections;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Bentley.Interop.MicroStationDGN
{
	[Guid("84194223-8F2F-411e-847E-EEBC5D0EEEC6")]
	[ComImport]
	public interface RasterInformation
	{
		string FullName
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
		}

		string Name
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
		}

		ModelReference ModelReference
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		/// <summary>
		/// True when the raster's file cannot be found, while its entry can still be listed.
		/// </summary>
		bool IsFileMissing
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			get;
		}
	}
}
