// The host's COM interop declaration Bentley.Interop.MicroStationDGN.CellElement, as 042_Bentley declares it (the parts'
// copies leave their builds; the Bentley stand-in compiles it once, without the TypeIdentifier marker of an embedded copy; internal, and seen by the parts that declare it, as an embedded interop type is seen only in its part, so that parts importing both this namespace and the host's .NET element namespace keep one CellElement; its base Element is the stand-in's).
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Bentley.Interop.MicroStationDGN
{
	/// <summary>
	/// This is a placed cell instance. It becomes visible only after Redraw, once it has been added
	/// to a model.
	/// </summary>
	[ComImport, Guid("30E6ED0B-453B-11D5-A93C-00508B4D8FED")]
	internal partial interface CellElement : Element, PointElement, ComplexElement, DroppableElement
	{
		//
		// Method: Redraw
		//
		[MethodImpl(MethodImplOptions.InternalCall)]
		void Redraw([In, Optional] Bentley.Interop.MicroStationDGN.MsdDrawingMode DrawMode);
		//
		// Method: DrawToEnhancedMetafile
		//
		[MethodImpl(MethodImplOptions.InternalCall)]
		int DrawToEnhancedMetafile([In] int Width, [In] int Height, [In] bool DrawBackGround);
		// The cell's components (added for the parts that walk them).
		ElementEnumerator GetSubElements();
		bool MoveToNextElement(bool EnterComplexElements = false);
		_Element CopyCurrentElement();
		void ReplaceCurrentElement(_Element NewElement);
		void Transform(ref Transform3d Transform3d);
		Point3d Origin { get; }
		string Description { get; set; }
		/// <summary>The cell's name.</summary>
		string Name { get; set; }
		Point3d Scale { get; }
		Matrix3d Rotation { get; }
		void Move(ref Point3d Offset);
		void ScaleAll(ref Point3d Origin, double ScaleX, double ScaleY, double ScaleZ);
	}
}
