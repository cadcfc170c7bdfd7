// The host's COM interop declaration Bentley.Interop.MicroStationDGN.Point3d, as 035_BoxCulvertBuilder and 042_Bentley
// declare it (their copies leave their builds; the Bentley stand-in compiles it once, without the TypeIdentifier marker of an embedded copy).
using System;
using System.Runtime.InteropServices;

namespace Bentley.Interop.MicroStationDGN
{
	/// <summary>
	/// This is a COM point struct with sequential layout, distinct from DPoint3d.
	/// </summary>
	[Serializable, StructLayout(LayoutKind.Sequential, Pack = 8), Guid("7B10D1D8-7A13-4AB2-8119-DFB0606C0C56")]
	public partial struct Point3d
	{
		// Fields
		public double X;

		public double Y;

		public double Z;
	}
}
