/*
 * Declares IUnknown-based COM interop interfaces for sheet set data, plus a flags enum for custom
 * properties. IAcSmSheetSetMgr is the entry point: CreateDatabase or OpenDatabase returns an
 * AcSmDatabase, and Close takes that same object back. IAcSmSheetSet extends IAcSmSubset, which
 * extends IAcSmComponent, and each level redeclares inherited members with "new".
 */
using System;
using System.Runtime.InteropServices;
using System.Security;
using System.Security.Permissions;

namespace ACSMCOMPONENTS24Lib {

    #region Interfaces

    /// <summary>
    /// The runtime maps each method of an IUnknown COM interface to a native vtable slot in
    /// declaration order. Reordering, removing or inserting members here would make calls reach the
    /// wrong native method.
    /// </summary>
    [ComImport]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	[Guid("85AF8C40-BF76-4966-917A-B34739C5FFF3")]
	[TypeIdentifier]
    public interface IAcSmSheetSet : IAcSmSubset 
	{
		new string GetTypeName();
		
		new string GetName();
		
		new void SetName([In][MarshalAs(UnmanagedType.BStr)] string name);
		
		new string GetDesc();
		
		new void SetDesc([In][MarshalAs(UnmanagedType.BStr)] string desc);
		
		new AcSmCustomPropertyBag GetCustomPropertyBag();
		
		new IAcSmFileReference GetNewSheetLocation();
		
		new void SetNewSheetLocation([In][MarshalAs(UnmanagedType.Interface)] IAcSmFileReference pFileRef);
		
		new AcSmAcDbLayoutReference GetDefDwtLayout();
		
		new void SetDefDwtLayout([In][MarshalAs(UnmanagedType.Interface)] AcSmAcDbLayoutReference pLayoutRef);
		
		new void SetPromptForDwt([In] bool askForDwt);
		
		new IAcSmEnumComponent GetSheetEnumerator();
		
		/// <summary>
		/// Returns the created sheet, built from the given name and description.
		/// </summary>
		new AcSmSheet AddNewSheet([In][MarshalAs(UnmanagedType.BStr)] string name, [In][MarshalAs(UnmanagedType.BStr)] string desc);
		
		new void InsertComponent([In][MarshalAs(UnmanagedType.Interface)] IAcSmComponent newSheet, [In][MarshalAs(UnmanagedType.Interface)] IAcSmComponent beforeComp);
		
		new IAcSmSubset CreateSubset([In][MarshalAs(UnmanagedType.BStr)] string name, [In][MarshalAs(UnmanagedType.BStr)] string desc);
		
	}

	[ComImport]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	[Guid("FF31D373-6F52-4E66-AFA3-2547DA803079")]
	[TypeIdentifier]
    public interface IAcSmSheetSetMgr
	{
		/// <summary>
		/// An omitted template argument is sent as the string "0", and bAlwaysCreate defaults to
		/// true. These defaults are compiled into each caller, so changing them only affects
		/// callers that are recompiled.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		AcSmDatabase CreateDatabase([In][MarshalAs(UnmanagedType.BStr)] string filename
			, [In][MarshalAs(UnmanagedType.BStr)] string templatefilename = "0"
			, [In] bool bAlwaysCreate = true);
		
		/// <summary>
		/// By default, bFailIfAlreadyOpen is true.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		AcSmDatabase OpenDatabase([In][MarshalAs(UnmanagedType.BStr)] string filename, [In] bool bFailIfAlreadyOpen = true);
		
		void Close([In][MarshalAs(UnmanagedType.Interface)] AcSmDatabase db);
		
	}

	/// <summary>
	/// Only the name, description and property bag members of the base interface are redeclared
	/// with "new" here. Slot order depends on this declaration order.
	/// </summary>
	[ComImport]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	[Guid("3E020B92-D315-43CF-8CC2-101739158782")]
	[TypeIdentifier]
	public interface IAcSmSubset : IAcSmComponent
	{
		new string GetName();
		
		new string GetDesc();
		
		new AcSmCustomPropertyBag GetCustomPropertyBag();
		
		IAcSmFileReference GetNewSheetLocation();
		
		void SetNewSheetLocation([In][MarshalAs(UnmanagedType.Interface)] IAcSmFileReference pFileRef);
		
		AcSmAcDbLayoutReference GetDefDwtLayout();
		
		void SetDefDwtLayout([In][MarshalAs(UnmanagedType.Interface)] AcSmAcDbLayoutReference pLayoutRef);
		
		void SetPromptForDwt([In] bool askForDwt);
		
		IAcSmEnumComponent GetSheetEnumerator();
		
		AcSmSheet AddNewSheet([In][MarshalAs(UnmanagedType.BStr)] string name, [In][MarshalAs(UnmanagedType.BStr)] string desc);
		
		void InsertComponent([In][MarshalAs(UnmanagedType.Interface)] IAcSmComponent newSheet, [In][MarshalAs(UnmanagedType.Interface)] IAcSmComponent beforeComp);
		
		void RemoveSheet([MarshalAs(UnmanagedType.Interface)] AcSmSheet sheet);
		
	}
	#endregion


	/// <summary>
	/// Each value after EMPTY is a distinct power of two, so values can be OR-ed together. For
	/// example, CUSTOM_SHEET_PROP | IS_CHILD equals 2 | 8 = 10, and EMPTY (0) means no bits are
	/// set.
	/// </summary>
	[TypeIdentifier("7cc328b4-eb05-4611-b602-d23eaead2b2e", "ACSMCOMPONENTS24Lib.PropertyFlags")]
	public enum PropertyFlags
	{
        /// <remarks/>
        EMPTY = 0,
        /// <remarks/>
        CUSTOM_SHEETSET_PROP = 1,
        /// <remarks/>
        CUSTOM_SHEET_PROP = 2,
        /// <remarks/>
        CUSTOM_SUBSET_PROP = 4,
        /// <remarks/>
        IS_CHILD = 8
	}
}
