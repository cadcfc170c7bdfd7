/*
 * Declares managed views of COM callback interfaces, a standards-checker contract, a view
 * enumerator, an interpolation-curve class and an element interface. These let .NET code receive
 * calls from a COM host and call into it. No member has a C# body: each type is marked ComImport,
 * and each method or accessor is marked InternalCall with Runtime code type, so the interop layer
 * supplies the implementation. A call is matched by the interface GUID and then by vtable position
 * or by the member's DispId, so GUIDs, member order and DispIds must stay exactly as declared.
 * Many callbacks take ref parameters, which is how a handler hands a value back to its caller.
 */
namespace MicroStationDGN
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System;

    /// <summary>
    /// The GUID is the identity COM uses when it asks an object for this interface. Changing it
    /// means the object no longer matches, even if the member list is identical.
    /// </summary>
    [ComImport, Guid("857734BE-059E-46D0-961A-329F7A94CC3A"), TypeLibType(0x10c0)]
    public interface IEnterIdleEvent
    {
        /// <summary>
        /// Reserved is a plain input int, and the method returns nothing, so the caller gets no
        /// result back from the handler.
        /// </summary>
        [DispId(0x60020000), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void EnterIdle([In] int Reserved);
    }

    /// <summary>
    /// The five callbacks take no return values. Only LocateFilter has writable parameters, so it
    /// is the one place in this interface where a handler can influence the caller.
    /// </summary>
    [ComImport, Guid("67CBDE4A-F073-11D4-A8E6-00508B4D8FED"), TypeLibType(0x10c0)]
    public interface ILocateCommandEvents
    {
        [DispId(0x60020001), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void LocateFailed();
        /// <summary>
        /// Point and Accepted are passed by reference as in/out, so a handler can read the incoming
        /// values and overwrite them, and the caller sees whatever the handler leaves there.
        /// Element is marshaled as a COM interface pointer and is input only.
        /// </summary>
        [DispId(0x60020002), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void LocateFilter([In, MarshalAs(UnmanagedType.Interface)] _Element Element, [In, Out] ref Point3d Point, [In, Out] ref bool Accepted);
        [DispId(0x60020003), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void LocateReset();
        [DispId(0x60020004), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Cleanup();
        [DispId(0x60020005), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Start();
    }

    /// <summary>
    /// The two callbacks differ in how they take the dialog result. The opening call passes it by
    /// reference, so a handler can set it, while the closing call passes it by value, so a handler
    /// can only read it.
    /// </summary>
    [ComImport, Guid("7B7A5ED2-B100-11D5-A99D-00508B4D8FED"), TypeLibType(0x10c0)]
    public interface IModalDialogEvents
    {
        /// <summary>
        /// DialogBoxName arrives as a BSTR converted to a managed string. DialogResult is in/out,
        /// so a value assigned here is returned to the caller.
        /// </summary>
        [DispId(0x60020000), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void OnDialogOpened([In, MarshalAs(UnmanagedType.BStr)] string DialogBoxName, [In, Out] ref MsdDialogBoxResult DialogResult);
        [DispId(0x60020001), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void OnDialogClosed([In, MarshalAs(UnmanagedType.BStr)] string DialogBoxName, [In] MsdDialogBoxResult DialogResult);
    }

    /// <summary>
    /// The DispIds here are not contiguous, and member order still defines the vtable slots. New
    /// members must go at the end with their own DispIds rather than into the gaps.
    /// </summary>
    [ComImport, TypeLibType(0x10c0), Guid("B381B702-E0B9-11D4-A8D8-00508B4D8FED")]
    public interface IPrimitiveCommandEvents
    {
        /// <summary>
        /// The parameter has the same name as the method. Both BSTR marshaling and the name are
        /// part of the contract seen by dispatch callers.
        /// </summary>
        [DispId(0x60020000), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Keyin([In, MarshalAs(UnmanagedType.BStr)] string Keyin);
        [DispId(0x60020002), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Reset();
        [DispId(0x60020003), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Cleanup();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020005)]
        void Start();
    }

    /// <summary>
    /// Both this interface and IPrimitiveCommandTerminatedEvent declare a single member with no
    /// parameters and no result, so the call itself is the whole message.
    /// </summary>
    [Guid("9E5A538B-7CE5-4A9B-8A97-775B1549B751"), TypeLibType(0x10d0), ComImport]
    public interface IPrimitiveCommandRestartedEvent
    {
        [DispId(0x60020000), TypeLibFunc(0x40), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Restart();
    }

    [ComImport, Guid("2BB63794-A5C4-40AE-AD07-2999BC6E2961"), TypeLibType(0x10d0)]
    public interface IPrimitiveCommandTerminatedEvent
    {
        [DispId(0x60020000), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), TypeLibFunc(0x40)]
        void CommandTerminated();
    }

    /// <summary>
    /// Unlike the other interfaces, this one sets its interface type explicitly and gives no
    /// DispIds. Its four methods are therefore reached only by their position, and reordering them
    /// changes which call a caller reaches.
    /// </summary>
    [ComImport, TypeLibType(0x80), Guid("D2F54DCC-10CB-4F85-AE5C-94739B211723"), InterfaceType(1)]
    public interface IPrintEvents
    {
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void BeginPrintSet();
        /// <summary>
        /// isSuccess is an input bool, and it is the only data the end-of-set call receives. The
        /// begin calls take no arguments.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void EndPrintSet([In] bool isSuccess);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void BeginPrintPage();
        /// <summary>
        /// The page-level pair mirrors the set-level pair: BeginPrintPage has no arguments and
        /// EndPrintPage takes only a success flag.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void EndPrintPage([In] bool isSuccess);
    }

    /// <summary>
    /// DispIds run 1 to 8 in declaration order here, rather than in the 0x6002xxxx range used by
    /// the other interfaces. They must still match what the caller uses.
    /// </summary>
    [Guid("098F60BC-C2C5-49C0-816A-31FECBA00AB7"), TypeLibType(0x10c0), ComImport]
    public interface IRasterEvents
    {
        /// <summary>
        /// RasterId is a C# long, so it crosses the boundary as a 64-bit integer. Narrowing the
        /// type would change the signature that callers marshal.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(1)]
        void AfterRasterOpen([In] long RasterId);
        [DispId(2), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void BeforeRasterClose([In] long RasterId);
        [DispId(3), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void AfterRasterClose();
        /// <summary>
        /// The Before and After modify calls take the same two inputs, so a handler can pair them
        /// by RasterId and ModificationType.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(4)]
        void BeforeRasterModify([In] long RasterId, [In] MsdRasterModificationType ModificationType);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(5)]
        void AfterRasterModify([In] long RasterId, [In] MsdRasterModificationType ModificationType);
        /// <summary>
        /// IsRasterSelected is input only, so the handler receives the selection state but cannot
        /// change it.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(6)]
        void AfterRasterSelect([In] long RasterId, [In] bool IsRasterSelected);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(7)]
        void BeforeRasterPlot();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(8)]
        void AfterRasterPlot();
    }

    [ComImport, Guid("4CA2D743-20BB-422C-9B2D-2CE66B757751"), TypeLibType(0x10c0)]
    public interface ISaveAsEvents
    {
        [DispId(0x60020002), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void AfterSaveAs();
    }

    /// <summary>
    /// The properties here expose getters only. All data flows out through them, while the methods
    /// carry the inputs and the by-reference results.
    /// </summary>
    [ComImport, TypeLibType(0x10c0), Guid("C281E4C7-12F0-4704-8633-E15EB6F9EF46")]
    public interface IStandardsChecker
    {
        [DispId(0x60020000)]
        bool HasSettings { [DispId(0x60020000), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
        [DispId(0x60020001)]
        bool FoundSettings { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020001)] get; }
        /// <summary>
        /// The string properties return BSTRs that are converted to managed strings on each read.
        /// </summary>
        [DispId(0x60020002)]
        string IdentityString { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020002)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(0x60020003)]
        string DialogString { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020003)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(0x60020004)]
        string VersionString { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020004)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(0x60020005)]
        string Description { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020005)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(0x60020006), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void EditSettings([In] bool IsReadOnly);
        /// <summary>
        /// ApplicationXMLNode is marshaled as an IDispatch pointer and typed as object, so any work
        /// on it goes through late binding.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020007)]
        void AddedCheckerToStandardsCheckerApps([In, MarshalAs(UnmanagedType.IDispatch)] object ApplicationXMLNode);
        /// <summary>
        /// Fixes, FixPropertiesLabel and FixProperties are all in/out, so the method can fill or
        /// replace them. SelectedFix is the only input-only argument.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020009)]
        void GetFixDetail([In, Out] ref Array Fixes, [In] int SelectedFix, [In, Out, MarshalAs(UnmanagedType.BStr)] ref string FixPropertiesLabel, [In, Out] ref Array FixProperties);
        [DispId(0x6002000a), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void DeleteSettings();
        [DispId(0x6002000b), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void CreateSettings();
        [DispId(0x6002000c)]
        bool CallForEachModel { [DispId(0x6002000c), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
    }

    /// <summary>
    /// TimerExpired passes RestartTimer by reference, so the value the handler assigns is what the
    /// caller reads back after the call returns.
    /// </summary>
    [ComImport, Guid("972E3384-A726-4500-8C28-0E4D31C80F95"), TypeLibType(0x10c0)]
    public interface ITimerEvent
    {
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020000)]
        void TimerExpired([In, Out] ref bool RestartTimer);
    }

    /// <summary>
    /// Both redraw callbacks take the same three parameters. The two arrays are in/out and may be
    /// replaced, while DrawMode is input only.
    /// </summary>
    [ComImport, Guid("2DE1AD04-D3E3-4FC0-BE6D-E47DC8810223"), TypeLibType(0x10c0)]
    public interface IViewUpdateEvents
    {
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020000)]
        void BeforeRedraw([In, Out] ref Array TheViews, [In, Out] ref Array TheModels, [In] MsdDrawingMode DrawMode);
        [DispId(0x60020001), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void AfterRedraw([In, Out] ref Array TheViews, [In, Out] ref Array TheModels, [In] MsdDrawingMode DrawMode);
    }

    /// <summary>
    /// The message fields and coordinates are all declared as 32-bit ints. Handled is the only
    /// by-reference parameter, so it is the only result the handler returns.
    /// </summary>
    [ComImport, TypeLibType(0x10d0), Guid("4DEBB6D3-B1CE-4286-A821-EC5BAD2903B7")]
    public interface IWindowsKeyMessageEvents
    {
        [TypeLibFunc(0x40), DispId(0x60020000), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void PreProcessMessage([In] int WindowHWND, [In] int MessageNumber, [In] int wParam, [In] int lParam, [In] int X, [In] int Y, [In, Out] ref bool Handled);
    }

    /// <summary>
    /// Next takes a requested count in Views and returns the items as one VARIANT, which is what
    /// UnmanagedType.Struct means on an object parameter. CountReturned tells the caller how many
    /// entries that VARIANT actually holds.
    /// </summary>
    [ComImport, TypeLibType(0x10d0), Guid("57EA6480-F2B9-11D4-A8EA-00508B4D8FED")]
    public interface I_ViewEnum
    {
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020000)]
        void Next([In] uint Views, [MarshalAs(UnmanagedType.Struct)] out object ViewArray, out uint CountReturned);
    }

    /// <summary>
    /// Creating an instance of this ComImport class asks COM for the object registered under this
    /// GUID. Every member is extern and is implemented by that object, so the class cannot be given
    /// managed bodies or fields.
    /// </summary>
    [ComImport, Guid("07461CDA-4B98-42FD-A862-8C45C4345AD7"), TypeLibType(2), ClassInterface((short) 0)]
    public class InterpolationCurveClass : _InterpolationCurve, InterpolationCurve
    {
        [TypeLibFunc(0x41), DispId(0x60020000), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void _GetCurveData([In, Out] ref int pVal, [In] int Size);
        /// <summary>
        /// get_FitPoint and set_FitPoint share one DispId and are marked SpecialName, so together
        /// they form a single indexed COM property keyed by Index. The setter takes the point by
        /// reference.
        /// </summary>
        [SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6002000a)]
        public virtual extern Point3d get_FitPoint([In] int Index);
        [SpecialName, DispId(0x6002000a), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void set_FitPoint([In] int Index, [In, Out] ref Point3d Point3d);
        /// <summary>
        /// The result is a SAFEARRAY of Point3d records, surfaced as System.Array. Its elements are
        /// therefore Point3d values that must be cast when read.
        /// </summary>
        [DispId(0x6002000c), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_RECORD, SafeArrayUserDefinedSubType=typeof(Point3d))]
        public virtual extern Array GetFitPoints();
        /// <summary>
        /// FitPoints must be an array of Point3d, because it is marshaled as a SAFEARRAY of that
        /// record type. It is passed by reference, so the call can replace it.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6002000d)]
        public virtual extern void SetFitPoints([In, Out, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_RECORD, SafeArrayUserDefinedSubType=typeof(Point3d))] ref Array FitPoints);
        /// <summary>
        /// The start and end tangents each pair a getter and a setter under one DispId, with the
        /// setter taking its Point3d by reference, in the same way as FitPoint.
        /// </summary>
        [DispId(0x6002000e), SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern Point3d get_StartTangent();
        [DispId(0x6002000e), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName]
        public virtual extern void set_StartTangent([In, Out] ref Point3d Point3d);
        [DispId(0x60020010), SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern Point3d get_EndTangent();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName, DispId(0x60020010)]
        public virtual extern void set_EndTangent([In, Out] ref Point3d Point3d);
        /// <summary>
        /// Unlike GetFitPoints, this return carries no marshaling attribute, so the element type of
        /// the returned array is not fixed by this declaration.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020012)]
        public virtual extern Array GetParameters();
        /// <summary>
        /// The copy comes back as an InterpolationCurve interface pointer rather than as this
        /// class.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020013)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern InterpolationCurve Copy();
    }

    /// <summary>
    /// This interface combines intersection and projection queries with general element properties.
    /// Like the others, it depends on member order and DispIds matching the host.
    /// </summary>
    [ComImport, TypeLibType(0x10c0), Guid("9DFFE7B0-C996-4D3F-817A-4B82D19B768A")]
    public interface IntersectableElement
    {
        [TypeLibFunc(0x41), DispId(0x60020000), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void _GetElementData([In, Out] ref int pVal, [In] int Size);
        /// <summary>
        /// Both intersection methods return SAFEARRAYs of Point3d records. They differ in the
        /// Matrix3d argument: the first passes it in/out, while the second marks it input only.
        /// </summary>
        [DispId(0x60020001), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_RECORD, SafeArrayUserDefinedSubType=typeof(Point3d))]
        Array GetIntersectionPoints([In, MarshalAs(UnmanagedType.Interface)] _Element Intersector, [In, Out] ref Matrix3d Rotation);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020002)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_RECORD, SafeArrayUserDefinedSubType=typeof(Point3d))]
        Array GetIntersectionPointsOnIntersector([In, MarshalAs(UnmanagedType.Interface)] _Element Intersector, [In] ref Matrix3d Matrix);
        /// <summary>
        /// The three ProjectPointOnPerpendicular variants differ only in their parameters. The
        /// plain version and variant 2 take Point and Rotation in/out, while variant 1 adds
        /// BiasPoint and marks all three inputs as input only.
        /// </summary>
        [DispId(0x60020003), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        Point3d ProjectPointOnPerpendicular([In, Out] ref Point3d Point, [In, Out] ref Matrix3d Rotation);
        /// <summary>
        /// Point and ClosePoint are in/out, while Rotation is input only. The projected point is
        /// the return value.
        /// </summary>
        [DispId(0x60020004), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        Point3d ProjectPointOnTangent([In, Out] ref Point3d Point, [In, Out] ref Point3d ClosePoint, [In] ref Matrix3d Rotation);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020005)]
        Point3d ProjectPointOnPerpendicular1([In] ref Point3d Point, [In] ref Point3d BiasPoint, [In] ref Matrix3d Rotation);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020006)]
        Point3d ProjectPointOnPerpendicular2([In, Out] ref Point3d Point, [In, Out] ref Matrix3d Rotation);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020007)]
        long MdlElementRef();
        [DispId(0x60020008), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        int DrawToEnhancedMetafile([In] int Width, [In] int Height, [In] bool DrawBackGround);
        /// <summary>
        /// The application name is sent as a BSTR, and the result is an XDataObject interface
        /// pointer. SetXData1 takes the same name with the object to store.
        /// </summary>
        [DispId(0x60020009), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        XDataObject GetXData1([In, MarshalAs(UnmanagedType.BStr)] string ApplicationName);
        [DispId(0x6002000a), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetXData1([In, MarshalAs(UnmanagedType.BStr)] string ApplicationName, [In, MarshalAs(UnmanagedType.Interface)] XDataObject NewXData);
        /// <summary>
        /// The read-write properties declare their getter and setter under one DispId, with the
        /// setter's value marked as input.
        /// </summary>
        [DispId(0x6002000b)]
        bool IsHighlighted { [DispId(0x6002000b), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6002000b)] [param: In] set; }
        [DispId(0x6002000d)]
        double Transparency { [DispId(0x6002000d), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6002000d)] [param: In] set; }
        /// <summary>
        /// ParentID is read-only and returns a DLong struct by value.
        /// </summary>
        [DispId(0x6002000f)]
        DLong ParentID { [DispId(0x6002000f), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
        [DispId(0x60020010)]
        int DisplayPriority { [DispId(0x60020010), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020010)] [param: In] set; }
        [DispId(0x60020012)]
        bool IsSmartSolidElement { [TypeLibFunc(0x400), DispId(0x60020012), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
        /// <summary>
        /// Line style parameters travel as a LineStyleParameters interface pointer in both
        /// directions, so the getter and SetLineStyleParameters exchange the same object type.
        /// </summary>
        [DispId(0x60020014), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        LineStyleParameters GetLineStyleParameters();
        [DispId(0x60020015), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetLineStyleParameters([In, MarshalAs(UnmanagedType.Interface)] LineStyleParameters Parameters);
    }
}
