/*
 * Declares the base COM element interface with type tests. IsShapeElement, IsComplexShapeElement
 * and IsEllipseElement report the element's kind, and AsEllipseElement returns the element as an
 * EllipseElement.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Bentley.Interop.MicroStationDGN
{
	/// <summary>
	/// ShapeElement, ComplexShapeElement, EllipseElement and CellElement all inherit this
	/// interface, so these checks apply to each of them.
	/// </summary>
	[ComImport, Guid("C9F8AC07-4FD2-496B-B9F0-EDD75A0551C0"), TypeIdentifier]
	public interface Element
	{
		//
		// Method: IsComplexShapeElement
		//
		[MethodImpl(MethodImplOptions.InternalCall)]
		bool IsComplexShapeElement();
		//
		// Method: IsEllipseElement
		//
		[MethodImpl(MethodImplOptions.InternalCall)]
		bool IsEllipseElement();
		//
		// Method: AsEllipseElement
		//
		[MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.Interface)]
		Bentley.Interop.MicroStationDGN.EllipseElement AsEllipseElement();
		//
		// Method: IsShapeElement
		//
		[MethodImpl(MethodImplOptions.InternalCall)]
		bool IsShapeElement();
	}
}
