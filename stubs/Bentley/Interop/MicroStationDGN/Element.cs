// The host's COM interop declaration Bentley.Interop.MicroStationDGN.Element, as 042_Bentley declares it (the parts'
// copies leave their builds; the Bentley stand-in compiles it once, without the TypeIdentifier marker of an embedded copy; internal, and seen by the parts that declare it, as an embedded interop type is seen only in its part, so that parts importing both this namespace and the host's .NET element namespace keep one Element).
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Bentley.Interop.MicroStationDGN
{
	/// <summary>
	/// This is the base element interface. Check the Is methods before calling AsEllipseElement.
	/// </summary>
	[ComImport, Guid("C9F8AC07-4FD2-496B-B9F0-EDD75A0551C0")]
	internal interface Element : _Element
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

		/// <summary>Whether the element is a line or line string.</summary>
		bool IsLineElement();

		LineElement AsLineElement();

		/// <summary>The element's id in its model (0 while it is in none).</summary>
		long ID { get; }
		/// <summary>The element's id as a 64-bit number (the same as ID in the stand-in).</summary>
		long ID64 { get; }
		/// <summary>The element's graphic group number (0: none).</summary>
		int GraphicGroup { get; set; }
		/// <summary>Whether the element was read through a reference attachment of the active file.</summary>
		bool IsFromAttachment { get; }
		bool IsHighlighted { get; set; }
		bool IsSnappable { get; set; }
		void Move(ref Bentley.Interop.MicroStationDGN.Point3d Offset);
		MsdElementType Type { get; }
		ModelReference ModelReference { get; }

		bool IsLocked { get; set; }

		/// <summary>The host's native element descriptor; the stand-in has none to hand out.</summary>
		long MdlElementDescrP(bool Rewrite = false);
		TextElement AsTextElement();
		TextNodeElement AsTextNodeElement();
		CellElement AsCellElement();
		ApplicationElement AsApplicationElement();
		XDatum[] GetXData(string ApplicationName);
		void SetXData(string ApplicationName, ref XDatum[] XData);
		void DeleteXData(string ApplicationName);
	}
}
