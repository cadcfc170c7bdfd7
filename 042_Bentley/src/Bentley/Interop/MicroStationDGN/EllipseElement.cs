/*
 * Declares the COM ellipse interface, which Element.AsEllipseElement returns and which offers
 * Perimeter and PointAtDistance.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Bentley.Interop.MicroStationDGN
{
	/// <summary>
	/// PointAtDistance takes a double and returns a Point3d struct by value rather than a COM
	/// object.
	/// </summary>
	[ComImport, Guid("15C47BD3-82E9-41E7-A709-5B87CCCD8131"), TypeIdentifier]
	public interface EllipseElement : Element, ClosedElement, EllipticalElement, IntersectableElement, PlanarElement, TraversableElement
	{
		//
		// Method: Perimeter
		//
		[MethodImpl(MethodImplOptions.InternalCall)]
		double Perimeter();
		//
		// Method: PointAtDistance
		//
		[MethodImpl(MethodImplOptions.InternalCall)]
		Bentley.Interop.MicroStationDGN.Point3d PointAtDistance([In] double Distance);
	}
}
