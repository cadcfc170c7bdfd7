/*
 * Declares the COM design file interface returned by Application.ActiveDesignFile and
 * OpenDesignFileForProgram, which exposes the file's Fence, its Models and Close.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Bentley.Interop.MicroStationDGN
{
	[ComImport, Guid("7743AC1C-62A1-42F0-B42D-01B67A6F2E9C"), TypeIdentifier]
	public interface DesignFile
	{
		//
		// プロパティ: Fence
		//
		Bentley.Interop.MicroStationDGN.Fence Fence
		{
			// Fence.CreateElement yields an Element to classify.
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}
		//
		// Method: Close
		//
		[MethodImpl(MethodImplOptions.InternalCall)]
		void Close();
		//
		// プロパティ: Models
		//
		Bentley.Interop.MicroStationDGN.ModelReferences Models
		{
			// foreach works on this collection through the ModelReferences enumerator marshaler.
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}
	}
}
