/*
 * Conversion mode for attaching a cell library; both calls in SplatterCells pass Never, value 0.
 */
using System;
using System.Runtime.InteropServices;

namespace Bentley.Interop.MicroStationDGN
{
	[Serializable, TypeIdentifier("cf9f97bf-39f2-4b8e-835c-8be9e99daf5b", "Bentley.Interop.MicroStationDGN.MsdConversionMode")]
	public enum MsdConversionMode
	{
		// Fields
		Always = 1,

		Never = 0,

		Prompt = 2
	}
}
