/*
 * A 3×3 matrix value made of three Point3d rows, nine doubles in all, exchanged with the host.
 */
using System;
using System.Runtime.InteropServices;

namespace Bentley.Interop.MicroStationDGN
{
	/// <summary>
	/// Sequential layout with Pack 8 must match the native struct, so the field order and field
	/// types must not change.
	/// </summary>
	[Serializable, StructLayout(LayoutKind.Sequential, Pack = 8), TypeIdentifier("cf9f97bf-39f2-4b8e-835c-8be9e99daf5b", "Bentley.Interop.MicroStationDGN.Matrix3d"), Guid("1DC0E639-5682-464A-8C8B-238A93CA0BFB")]
	public struct Matrix3d
	{
		// Fields
		public Bentley.Interop.MicroStationDGN.Point3d RowX;

		public Bentley.Interop.MicroStationDGN.Point3d RowY;

		public Bentley.Interop.MicroStationDGN.Point3d RowZ;
	}
}
