// The host's COM interop declaration Bentley.Interop.MicroStationDGN.Matrix3d, as 042_Bentley declares it (the parts'
// copies leave their builds; the Bentley stand-in compiles it once, without the TypeIdentifier marker of an embedded copy).
using System;
using System.Runtime.InteropServices;

namespace Bentley.Interop.MicroStationDGN
{
	/// <summary>
	/// This is a rotation matrix stored as three Point3d rows, laid out in sequence for COM
	/// marshalling.
	/// </summary>
	[Serializable, StructLayout(LayoutKind.Sequential, Pack = 8), Guid("1DC0E639-5682-464A-8C8B-238A93CA0BFB")]
	public struct Matrix3d
	{
		// Fields
		public Bentley.Interop.MicroStationDGN.Point3d RowX;

		public Bentley.Interop.MicroStationDGN.Point3d RowY;

		public Bentley.Interop.MicroStationDGN.Point3d RowZ;
	}
}
