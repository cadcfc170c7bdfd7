/*
 * Declares the COM command state interface reached through Application.CommandState; its single
 * member, StartDefaultCommand, takes no arguments.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Bentley.Interop.MicroStationDGN
{
	[ComImport, Guid("ED2EB821-EA2A-11D4-A8E0-00508B4D8FED"), TypeIdentifier]
	public interface CommandState
	{
		//
		// Method: StartDefaultCommand
		//
		[MethodImpl(MethodImplOptions.InternalCall)]
		void StartDefaultCommand();
	}
}
