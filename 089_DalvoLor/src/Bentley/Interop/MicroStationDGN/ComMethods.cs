/*
 * Declares, by hand, the COM interfaces of the MicroStation DGN object model that this add-in
 * calls. Each interface is tied to its COM type by its Guid and marked with TypeIdentifier for
 * type equivalence. Each member is marked InternalCall with Runtime code, so the runtime forwards
 * calls to the underlying COM object. Application is the entry object and is reached through
 * Program.microstation. CommandState starts commands that take an IPrimitiveCommandEvents object,
 * which receives the command's events, and DesignFile exposes the levels of a file.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

namespace Bentley.Interop.MicroStationDGN
{
    #region Interfaces

    /// <summary>
    /// Dual interface, so callers can bind either through the vtable or by the DispId values given
    /// on its members.
    /// </summary>
    [ComImport, InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [Guid("DD0B3F5A-E246-4944-A3F8-EB55FE7C8CAC")]
    [TypeIdentifier]
    public interface Application
    {
        ModelReference ActiveModelReference
        {
            // Interface return values are marshalled as COM interface pointers wrapped for managed
            // callers.
            [DispId(118)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)][return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        DesignFile ActiveDesignFile
        {
            [DispId(116)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)][return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        /// <summary>
        /// Optional lets callers omit the string, which is passed as a COM BSTR.
        /// </summary>
        [DispId(325)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        void ShowCommand([In, Optional, MarshalAs(UnmanagedType.BStr)] string Command);

        [DispId(338)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        void ShowPrompt([In, Optional, MarshalAs(UnmanagedType.BStr)] string Prompt);

        CommandState CommandState
        {
            [DispId(113)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)][return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        Settings ActiveSettings
        {
            [DispId(146)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)][return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        /// <summary>
        /// The vertex array is passed by reference in both directions, so changes made by the
        /// callee come back to the caller. The template element is passed as an interface pointer.
        /// </summary>
        [DispId(560)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)][return: MarshalAs(UnmanagedType.Interface)]
        LineElement CreateLineElement1([In, MarshalAs(UnmanagedType.Interface)] Element Template, [In, Out] ref Point3d[] Vertices);

        /// <summary>
        /// Two-point form of the same line creation, with each point passed by reference in both
        /// directions.
        /// </summary>
        [DispId(561)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)][return: MarshalAs(UnmanagedType.Interface)]
        LineElement CreateLineElement2([In, MarshalAs(UnmanagedType.Interface)] Element Template, [In, Out] ref Point3d StartPoint, [In, Out] ref Point3d EndPoint);

        /// <summary>
        /// mainuserform uses this to post warning messages to the user.
        /// </summary>
        MessageCenter MessageCenter
        {
            [DispId(512)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)][return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
    }
    #endregion

    [ComImport, Guid("ED2EB821-EA2A-11D4-A8E0-00508B4D8FED"), InterfaceType(ComInterfaceType.InterfaceIsDual), TypeIdentifier]
    public interface CommandState
    {
        /// <summary>
        /// Takes the event object and an optional flag for key-in input.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        void StartPrimitive([In, MarshalAs(UnmanagedType.Interface)] IPrimitiveCommandEvents EventHandlers, [In, Optional] bool WantKeyins);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        void StartDynamics();

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        void StartDefaultCommand();
    }
    /// <summary>
    /// Only the Levels property is declared, and its getter carries its DispId and marshalling on
    /// one line.
    /// </summary>
    [ComImport, TypeIdentifier, Guid("7743AC1C-62A1-42F0-B42D-01B67A6F2E9C"), InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface DesignFile
    {
        Levels Levels { [DispId(103), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)][return: MarshalAs(UnmanagedType.Interface)] get; }
    }
    /// <summary>
    /// Based on IUnknown rather than dual, so it is reached only through its vtable, and member
    /// order defines the slots the caller uses.
    /// </summary>
    [ComImport, Guid("B381B702-E0B9-11d4-A8D8-00508B4D8FED"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown), TypeIdentifier]
    public interface IPrimitiveCommandEvents
    {
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        void Keyin([In, MarshalAs(UnmanagedType.BStr)] string Keyin);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        void DataPoint([In, Out] ref Point3d Point, [MarshalAs(UnmanagedType.Interface)] View View);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        void Reset();

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        void Cleanup();

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        void Dynamics([In, Out] ref Point3d Point, [In, MarshalAs(UnmanagedType.Interface)] View View, [In] MsdDrawingMode DrawMode);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        void Start();
    }
}
