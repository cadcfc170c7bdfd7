// The host's COM interop declaration Bentley.Interop.MicroStationDGN.Fence, as 042_Bentley declares it (the parts'
// copies leave their builds; the Bentley stand-in compiles it once, without the TypeIdentifier marker of an embedded copy; internal, and seen by the parts that declare it, as an embedded interop type is seen only in its part, so that parts importing both this namespace and the host's .NET element namespace keep one Fence).
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Bentley.Interop.MicroStationDGN
{
	/// <summary>
	/// CreateElement turns the current fence into an element.
	/// </summary>
	[ComImport, Guid("7A54FA94-6264-4310-91A5-4900B3553B4B")]
	internal interface Fence
	{
		//
		// Method: CreateElement
		//
		[MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.Interface)]
		Bentley.Interop.MicroStationDGN.Element CreateElement();
		// Whether a fence is defined, and the elements it holds.
		bool IsDefined { get; }
		ElementEnumerator GetContents(bool InsideOnly = false, bool Overlap = false);
	}
}
