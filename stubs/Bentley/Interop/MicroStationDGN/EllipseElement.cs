// The host's COM interop declaration Bentley.Interop.MicroStationDGN.EllipseElement, as 042_Bentley declares it (the parts'
// copies leave their builds; the Bentley stand-in compiles it once, without the TypeIdentifier marker of an embedded copy; internal, and seen by the parts that declare it, as an embedded interop type is seen only in its part, so that parts importing both this namespace and the host's .NET element namespace keep one EllipseElement).
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Bentley.Interop.MicroStationDGN
{
	/// <summary>
	/// The boundary of an ellipse can be sampled with PointAtDistance along its Perimeter.
	/// </summary>
	[ComImport, Guid("15C47BD3-82E9-41E7-A709-5B87CCCD8131")]
	internal interface EllipseElement : Element, ClosedElement, EllipticalElement, IntersectableElement, PlanarElement, TraversableElement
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
