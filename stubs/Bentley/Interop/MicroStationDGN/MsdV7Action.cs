// The host's COM interop declaration Bentley.Interop.MicroStationDGN.MsdV7Action, as 100_Bentley declares it (its copy
// leaves 100's build; the Bentley stand-in compiles it once, without the TypeIdentifier marker of an embedded copy, for every part).
using System;
using System.Collections;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Bentley.Interop.MicroStationDGN
{
	[Serializable]
	public enum MsdV7Action
	{
		AskUser,
		UpgradeToV8,
		/// <summary>
		/// Open read-only (075_APP opens other design files so).
		/// </summary>
		ReadOnly = 2,
		/// <summary>The same action under the prefixed name 075 uses.</summary>
		msdV7ActionReadOnly = ReadOnly,
		/// <summary>
		/// Workmode is pinned to 3; the numbers must match what the program expects, so none may be
		/// renumbered or reordered.
		/// </summary>
		Workmode = 3,
		/// <summary>The same action under the prefixed name 210 uses.</summary>
		msdV7ActionWorkmode = Workmode,
		/// <summary>Open as the file is, asking nothing (the name 051_CreateFileV8i calls it by).</summary>
		MsdV7ActionNone = 4,
		/// <summary>The interop's own name of UpgradeToV8 (044_BRIVABEX calls it by).</summary>
		msdV7ActionUpgradeToV8 = UpgradeToV8,
		/// <summary>The name of AskUser 212's SheetInfo library calls it by.</summary>
		MsdV7ActionAsk = AskUser
	}
}
