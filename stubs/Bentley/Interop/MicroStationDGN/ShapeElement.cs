// The host's COM interop declaration Bentley.Interop.MicroStationDGN.ShapeElement, as 042_Bentley declares it (the parts'
// copies leave their builds; the Bentley stand-in compiles it once, without the TypeIdentifier marker of an embedded copy; internal, and seen by the parts that declare it, as an embedded interop type is seen only in its part, so that parts importing both this namespace and the host's .NET element namespace keep one ShapeElement).
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Bentley.Interop.MicroStationDGN
{
	/// <summary>
	/// GetVertices returns the shape's vertex array.
	/// </summary>
	[ComImport, Guid("EA775B29-7513-482D-8260-47B8B2E5E1A8")]
	internal interface ShapeElement : Element, ClosedElement, PlanarElement, IntersectableElement, PossiblyPlanarElement, TraversableElement, VertexList
	{
		//
		// Method: GetVertices
		//
		[MethodImpl(MethodImplOptions.InternalCall)]
		Bentley.Interop.MicroStationDGN.Point3d[] GetVertices();
		// Fill and area pattern (added for the parts that set them).
		MsdFillMode FillMode { get; set; }
		int FillColor { get; set; }
		void SetPattern(Pattern Pattern, Matrix3d Rotation);
	}
}
