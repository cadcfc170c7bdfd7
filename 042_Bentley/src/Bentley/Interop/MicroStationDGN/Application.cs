/*
 * Declares the COM Application interface that the cell placement code uses to reach the host.
 * SplatterCells calls AttachCellLibrary with MsdConversionMode.Never, builds a rotation with
 * Matrix3dFromAxisAndRotationAngle, creates a cell with CreateCellElement2, then adds it through
 * ActiveModelReference. No member has a managed body; each call or property read goes through the
 * COM object, with strings passed as BSTRs.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Bentley.Interop.MicroStationDGN
{
	/// <summary>
	/// TypeIdentifier lets the runtime treat this interface as equivalent to another with the same
	/// Guid. CreateCellElement2 takes Origin, Scale and Rotation as [In, Out] ref, so the host may
	/// write back into the caller's structs. SplatterCells passes a scale of (s, s, 1) and the
	/// matrix built for axis 2.
	/// </summary>
	[ComImport, Guid("DD0B3F5A-E246-4944-A3F8-EB55FE7C8CAC"), TypeIdentifier]
	public interface Application
	{
		//
		// Method: Matrix3dFromAxisAndRotationAngle
		//
		[MethodImpl(MethodImplOptions.InternalCall)]
		Bentley.Interop.MicroStationDGN.Matrix3d Matrix3dFromAxisAndRotationAngle([In] int Axis, [In] double Radians);
		//
		// プロパティ: ActiveModelReference
		//
		Bentley.Interop.MicroStationDGN.ModelReference ActiveModelReference
		{
			// SplatterCells reads this again for every cell it places and passes each new cell to
			// AddElement.
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}
		//
		// プロパティ: ActiveDesignFile
		//
		Bentley.Interop.MicroStationDGN.DesignFile ActiveDesignFile
		{
			// Leads to the design file's Fence and Models.
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}
		//
		// プロパティ: ActiveWorkspace
		//
		Bentley.Interop.MicroStationDGN.Workspace ActiveWorkspace
		{
			// Leads to Workspace.ConfigurationVariableValue.
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}
		//
		// プロパティ: CommandState
		//
		Bentley.Interop.MicroStationDGN.CommandState CommandState
		{
			// Leads to StartDefaultCommand.
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}
		//
		// Method: CreateCellElement2
		//
		[MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.Interface)]
		Bentley.Interop.MicroStationDGN.CellElement CreateCellElement2([In, MarshalAs(UnmanagedType.BStr)] string CellName, [In, Out] ref Bentley.Interop.MicroStationDGN.Point3d Origin, [In, Out] ref Bentley.Interop.MicroStationDGN.Point3d Scale, [In] bool TrueScale, [In, Out] ref Bentley.Interop.MicroStationDGN.Matrix3d Rotation);
		//
		// Method: CreateCellElement3
		//
		[MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.Interface)]
		Bentley.Interop.MicroStationDGN.CellElement CreateCellElement3([In, MarshalAs(UnmanagedType.BStr)] string CellName, [In, Out] ref Bentley.Interop.MicroStationDGN.Point3d Origin, [In] bool TrueScale);
		//
		// Method: AttachCellLibrary
		//
		[MethodImpl(MethodImplOptions.InternalCall)]
		void AttachCellLibrary([In, MarshalAs(UnmanagedType.BStr)] string CellLibraryName, [In, Optional] Bentley.Interop.MicroStationDGN.MsdConversionMode ConvertFromV7);
		//
		// Method: OpenDesignFileForProgram
		//
		[MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.Interface)]
		Bentley.Interop.MicroStationDGN.DesignFile OpenDesignFileForProgram([In, MarshalAs(UnmanagedType.BStr)] string DesignFileName, [In, Optional] bool ReadOnly);
	}
}
