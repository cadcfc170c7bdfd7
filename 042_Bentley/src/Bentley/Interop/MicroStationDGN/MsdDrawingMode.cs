/*
 * Drawing modes for CellElement.Redraw. SplatterCells passes Normal, which is 0 and so the enum's
 * default value.
 */
using System;
using System.Runtime.InteropServices;

namespace Bentley.Interop.MicroStationDGN
{
	[Serializable, TypeIdentifier("cf9f97bf-39f2-4b8e-835c-8be9e99daf5b", "Bentley.Interop.MicroStationDGN.MsdDrawingMode")]
	public enum MsdDrawingMode
	{
		// Fields
		Erase = 1,

		Hilite = 2,

		Normal = 0,

		Temporary = 3,

		TemporaryErase = 4,

		Xor = 6
	}
}
