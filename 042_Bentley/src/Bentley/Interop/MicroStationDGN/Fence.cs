/*
 * Declares the COM fence interface reached through DesignFile.Fence; CreateElement returns an
 * Element that callers can test with the Element Is methods.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Bentley.Interop.MicroStationDGN
{
	[ComImport, Guid("7A54FA94-6264-4310-91A5-4900B3553B4B"), TypeIdentifier]
	public interface Fence
	{
		//
		// Method: CreateElement
		//
		[MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.Interface)]
		Bentley.Interop.MicroStationDGN.Element CreateElement();
	}
}
