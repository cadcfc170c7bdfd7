/*
 * Declares the COM workspace interface from Application.ActiveWorkspace.
 * ConfigurationVariableValue takes a variable name and an optional Expand flag, with the name and
 * result passed as BSTRs.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Bentley.Interop.MicroStationDGN
{
	[ComImport, Guid("3BF7472B-08F9-49D9-B333-2B5FB19D9697"), TypeIdentifier]
	public interface Workspace
	{
		//
		// Method: ConfigurationVariableValue
		//
		[MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string ConfigurationVariableValue([In, MarshalAs(UnmanagedType.BStr)] string ConfigurationVariableName, [In, Optional] bool Expand);
	}
}
