/*
 * Declares the COM complex shape interface, whose ConstructVertexList takes a Tolerance and
 * returns a Point3d array. Element.IsComplexShapeElement tells whether an element is of this kind.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Bentley.Interop.MicroStationDGN
{
	[ComImport, Guid("A8A527DD-1732-4811-A4B4-F628D3D9CBE7"), TypeIdentifier]
	public interface ComplexShapeElement : Element, ClosedElement, ComplexElement, DroppableElement, IntersectableElement, PlanarElement, TraversableElement
	{
		//
		// Method: ConstructVertexList
		//
		[MethodImpl(MethodImplOptions.InternalCall)]
		Bentley.Interop.MicroStationDGN.Point3d[] ConstructVertexList([In] double Tolerance);
	}
}
