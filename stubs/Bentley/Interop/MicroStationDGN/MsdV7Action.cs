// The host's COM interop declaration Bentley.Interop.MicroStationDGN.MsdV7Action, as 100_Bentley declares it (its copy
// leaves 100's build; the Bentley stand-in compiles it once for every part).
using System;
using System.Collections;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Bentley.Interop.MicroStationDGN
{
	/// <summary>
	/// TypeIdentifier ties this enum to the program's type by name and GUID, so the name string
	/// must stay exactly as written.
	/// </summary>
	[Serializable]
	[TypeIdentifier("cf9f97bf-39f2-4b8e-835c-8be9e99daf5b", "Bentley.Interop.MicroStationDGN.MsdV7Action")]
	public enum MsdV7Action
	{
		AskUser,
		UpgradeToV8,
		/// <summary>
		/// Workmode is pinned to 3, so the value 2 is skipped; the numbers must match what the
		/// program expects, so none may be renumbered or reordered.
		/// </summary>
		Workmode = 3
	}
}
