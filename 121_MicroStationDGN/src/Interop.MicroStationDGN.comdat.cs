/*
 * Declares managed views of three COM interfaces: looking up item type handlers, a level's data,
 * line styles and user attribute blocks, and an enumerable collection of levels. Each is a
 * ComImport interface with no managed bodies, so every call is forwarded by the runtime to the COM
 * object behind the wrapper. No state is kept on the managed side. The Guid and DispId values must
 * match the COM server's type library, or binding fails.
 */
namespace MicroStationDGN
{
    /// <summary>
    /// TypeLibType 4288 combines the Dual, NonExtensible and Dispatchable flags, so the interface
    /// can be called through its vtable or through IDispatch. Under ComImport, the order in which
    /// methods are declared sets the vtable slot each call uses, so reordering members changes
    /// which server method runs.
    /// </summary>
    [System.Runtime.InteropServices.ComImport]
    [System.Runtime.InteropServices.TypeLibType(4288)]
    [System.Runtime.InteropServices.Guid("17D4C2A8-A33B-471A-9844-B2234B033829")]
    public interface _Items
    {
        /// <summary>
        /// InternalCall means the runtime supplies the body and marshals the call. Both strings go
        /// out as BSTRs, and the result comes back as an interface pointer wrapped as an
        /// ItemTypePropertyHandler.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(1)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        ItemTypePropertyHandler Find([System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string LibName, [System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string ItemTypeName, [System.Runtime.InteropServices.In, System.Runtime.InteropServices.Optional, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] ItemTypePropertyHandler PreviouslyFoundItem);
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(2)]
        void Refresh([System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string LibName);
        /// <summary>
        /// ItemTypeName is Optional, so C# callers may omit it and pass only the library name.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(3)]
        bool HasItems([System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string LibName, [System.Runtime.InteropServices.In, System.Runtime.InteropServices.Optional, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string ItemTypeName);
        /// <summary>
        /// The argument is marshalled as a plain IUnknown, so any COM-visible object can be passed.
        /// The server decides what kinds of object it accepts.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(4)]
        bool HasItem([System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IUnknown)] object source);
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(5)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        ItemTypePropertyHandler FindForItemType([System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IUnknown)] object source);
    }

    [System.Runtime.InteropServices.ComImport]
    [System.Runtime.InteropServices.TypeLibType(4288)]
    [System.Runtime.InteropServices.Guid("51186D24-E7EE-11D4-A8DE-00508B4D8FED")]
    public interface _Level
    {
        /// <summary>
        /// TypeLibFunc 65 sets the Restricted and Hidden flags, which keep this method out of
        /// normal browsing. The ref int is marshalled In/Out as the address of one int, and the
        /// server's value is copied back to the caller's variable. Size is passed as a separate
        /// value.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.TypeLibFunc(65)]
        [System.Runtime.InteropServices.DispId(1610743808)]
        void _GetLevelData([System.Runtime.InteropServices.In, System.Runtime.InteropServices.Out] ref int pVal, [System.Runtime.InteropServices.In] int Size);
        /// <summary>
        /// The let_ name together with SpecialName marks this as a property setter accessor rather
        /// than an ordinary method. The LineStyle argument is passed as an interface pointer.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName]
        [System.Runtime.InteropServices.DispId(1610743824)]
        void let_ElementLineStyle([System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] LineStyle pVal);
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName]
        [System.Runtime.InteropServices.DispId(1610743830)]
        void let_OverrideLineStyle([System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] LineStyle pVal);
        /// <summary>
        /// The SAFEARRAY returned by the server arrives as a System.Array, so callers must cast its
        /// elements to the expected type.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(1610743866)]
        System.Array GetUserAttributeData([System.Runtime.InteropServices.In] int AttributeID);
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(1610743867)]
        void AddUserAttributeData([System.Runtime.InteropServices.In] int AttributeID, [System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] DataBlock AttributeData);
        /// <summary>
        /// The short result is returned directly from the server call.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(1610743868)]
        short DeleteUserAttributeData([System.Runtime.InteropServices.In] int AttributeID, [System.Runtime.InteropServices.In] short Index);
    }

    [System.Runtime.InteropServices.ComImport]
    [System.Runtime.InteropServices.TypeLibType(4288)]
    [System.Runtime.InteropServices.Guid("A110FAE4-1C68-11D5-A919-00508B4D8FED")]
    public interface _Levels : System.Collections.IEnumerable
    {
        /// <summary>
        /// DispId -4 is the standard DISPID_NEWENUM. The custom marshaler wraps the server's
        /// IEnumVARIANT in an IEnumerator, which lets foreach iterate _Levels. The new modifier
        /// makes this method take the place of the inherited IEnumerable.GetEnumerator.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(-4)]
        [System.Runtime.InteropServices.TypeLibFunc(1088)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        new System.Collections.IEnumerator GetEnumerator();
        /// <summary>
        /// TypeLibFunc 64 marks this method Hidden in the type library. It can still be called.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(1610743811)]
        [System.Runtime.InteropServices.TypeLibFunc(64)]
        void Refresh();
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(1610743815)]
        void Rewrite();
    }
}
