/*
 * Declares the COM cell interface that Application.CreateCellElement2 returns; SplatterCells adds
 * each cell to the active model and then calls Redraw with MsdDrawingMode.Normal.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Bentley.Interop.MicroStationDGN
{
	/// <summary>
	/// Inherits Element, so the Element type tests also work on cells.
	/// </summary>
	[ComImport, Guid("30E6ED0B-453B-11D5-A93C-00508B4D8FED"), TypeIdentifier]
	public interface CellElement : Element, PointElement, ComplexElement, DroppableElement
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
	}
}
