// The host's COM interop declaration Bentley.Interop.MicroStationDGN.MsdConversionMode, as 042_Bentley declares it (the parts'
// copies leave their builds; the Bentley stand-in compiles it once, without the TypeIdentifier marker of an embedded copy).
using System;
using System.Runtime.InteropServices;

namespace Bentley.Interop.MicroStationDGN
{
	[Serializable]
	public enum MsdConversionMode
	{
		// Fields
		Always = 1,

		/// <summary>
		/// Never is zero and is the value passed when attaching libraries.
		/// </summary>
		Never = 0,

		Prompt = 2,
		/// <summary>The name 099's settings panel attaches cell libraries with (no conversion, as Never).</summary>
		msdConversionModeDefault = 0,
		/// <summary>The long name 202's add-in uses.</summary>
		MsdConversionModePrompt = 2,
		/// <summary>The long name 216's add-in uses.</summary>
		msdConversionModeAlways = 1,
		msdConversionModePrompt = 2,
		/// <summary>The names 216's add-in passes when it attaches its cell libraries (the stand-in attaches alike).</summary>
		msdConvertOnlyReferenced = 3,
		msdConversionModeReferenceFile = 4,
		/// <summary>The name 194 attaches its cell library with (no conversion, as Never).</summary>
		Default = 0
	}
}
