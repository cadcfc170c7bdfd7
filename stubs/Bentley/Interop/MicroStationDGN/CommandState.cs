// The host's COM interop declaration Bentley.Interop.MicroStationDGN.CommandState, as 042_Bentley declares it (its copy
// leaves 042's build; the Bentley stand-in compiles it once, without the TypeIdentifier marker of an embedded copy, implemented by Bentley.Host.Com.CommandStateObject).
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Bentley.Interop.MicroStationDGN
{
	/// <summary>
	/// This wraps the application's command state, used here only to start the default command.
	/// </summary>
	[ComImport, Guid("ED2EB821-EA2A-11D4-A8E0-00508B4D8FED")]
	public interface CommandState
	{
		//
		// Method: StartDefaultCommand
		//
		[MethodImpl(MethodImplOptions.InternalCall)]
		void StartDefaultCommand();

		/// <summary>Makes the primitive command the active command (its Start is called).</summary>
		void StartPrimitive(IPrimitiveCommandEvents CommandHandler, bool UseSameView = false);

		/// <summary>Turns on dynamics: the active primitive command's Dynamics runs before each data point.</summary>
		void StartDynamics();

		/// <summary>The active command's name, shown by the host.</summary>
		string CommandName { set; }

		void EnableAccuSnap();

		void SetDefaultCursor();

		/// <summary>The element of the active model nearest the point (master units) within the locate tolerance, or null.</summary>
		_Element LocateElement(ref Point3d Point, View View, bool ReadOnly);

		/// <summary>The view the last data point went to (a method, as 197 and 216 call it; Visual Basic calls it without parentheses).</summary>
		View LastView();
	}
}
