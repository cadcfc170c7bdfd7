// The host's COM interop declaration Bentley.Interop.MicroStationDGN.ComplexShapeElement, as 042_Bentley declares it (the parts'
// copies leave their builds; the Bentley stand-in compiles it once, without the TypeIdentifier marker of an embedded copy; internal, and seen by the parts that declare it, as an embedded interop type is seen only in its part, so that parts importing both this namespace and the host's .NET element namespace keep one ComplexShapeElement).
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Bentley.Interop.MicroStationDGN
{
	/// <summary>
	/// For a complex shape, ConstructVertexList approximates its boundary as points within the
	/// given tolerance.
	/// </summary>
	[ComImport, Guid("A8A527DD-1732-4811-A4B4-F628D3D9CBE7")]
	internal interface ComplexShapeElement : Element, ClosedElement, ComplexElement, DroppableElement, IntersectableElement, PlanarElement, TraversableElement
	{
		//
		// Method: ConstructVertexList
		//
		[MethodImpl(MethodImplOptions.InternalCall)]
		Bentley.Interop.MicroStationDGN.Point3d[] ConstructVertexList([In] double Tolerance);
	}
}
