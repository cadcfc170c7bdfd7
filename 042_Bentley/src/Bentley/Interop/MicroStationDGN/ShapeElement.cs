/*
 * Declares the COM shape interface, whose GetVertices returns a Point3d array;
 * Element.IsShapeElement tells whether an element is of this kind.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Bentley.Interop.MicroStationDGN
{
	[ComImport, Guid("EA775B29-7513-482D-8260-47B8B2E5E1A8"), TypeIdentifier]
	public interface ShapeElement : Element, ClosedElement, PlanarElement, IntersectableElement, PossiblyPlanarElement, TraversableElement, VertexList
	{
		//
		// Method: GetVertices
		//
		[MethodImpl(MethodImplOptions.InternalCall)]
		Bentley.Interop.MicroStationDGN.Point3d[] GetVertices();
	}
}
