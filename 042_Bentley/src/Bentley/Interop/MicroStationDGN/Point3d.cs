/*
 * A point of three doubles laid out sequentially in 24 bytes, used for cell origins and scales;
 * SplatterCells sets a scale's Z to 1.
 */
using System;
using System.Runtime.InteropServices;

namespace Bentley.Interop.MicroStationDGN
{
	[Serializable, StructLayout(LayoutKind.Sequential, Pack = 8), TypeIdentifier("cf9f97bf-39f2-4b8e-835c-8be9e99daf5b", "Bentley.Interop.MicroStationDGN.Point3d"), Guid("7B10D1D8-7A13-4AB2-8119-DFB0606C0C56")]
	public struct Point3d
	{
		// Fields
		public double X;

		public double Y;

		public double Z;
	}
}
