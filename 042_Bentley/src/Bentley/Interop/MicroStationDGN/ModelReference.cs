/*
 * Declares the COM model interface. AddElement inserts an element into the model, as SplatterCells
 * does with each new cell. Name, Description and CanBePlacedAsCell are read/write properties.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Bentley.Interop.MicroStationDGN
{
	[ComImport, Guid("D0529229-7C2D-48E0-B87C-6DFA583F47D4"), TypeIdentifier]
	public interface ModelReference
	{
		//
		// Method: AddElement
		//
		[MethodImpl(MethodImplOptions.InternalCall)]
		void AddElement([In, MarshalAs(UnmanagedType.Interface)] Bentley.Interop.MicroStationDGN.Element Element);

		//
		// プロパティ: Name
		//
		string Name
		{
			// The value comes back as a BSTR and is converted to a managed string.
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
			// The managed string is marshaled in as a BSTR.
			[MethodImpl(MethodImplOptions.InternalCall)]
			[param: In]
			[param: MarshalAs(UnmanagedType.BStr)]
			set;
		}

		//
		// プロパティ: Description
		//
		string Description
		{
			// Marshaled out as a BSTR like Name.
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
			// Marshaled in as a BSTR.
			[MethodImpl(MethodImplOptions.InternalCall)]
			[param: In]
			[param: MarshalAs(UnmanagedType.BStr)]
			set;
		}

		//
		// プロパティ: CanBePlacedAsCell
		//
		bool CanBePlacedAsCell
		{
			// In a COM interface a bool marshals as VARIANT_BOOL by default.
			[MethodImpl(MethodImplOptions.InternalCall)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[param: In]
			set;
		}
	}
}
