/*
 * Declares COM interfaces and one enum that let managed code drive a CAD automation server through
 * runtime-generated proxies; no member has a managed body. DesignFile exposes Models, whose
 * indexer yields a ModelReference that can be renamed, activated or asked for its Attachments.
 * RasterManager exposes Rasters, whose items expose RasterInformation, and that links back to a
 * ModelReference. TypeIdentifier makes each type match, by GUID or scope and name, the same type
 * in any other assembly, so instances can pass between assemblies that embed these declarations
 * separately.
 */
using System;
using System.Collections;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Bentley.Interop.MicroStationDGN
{
	#region Interface Attachments

	[Guid("E7EAE901-F6D3-4FFE-81A9-32618052BDA2")]
	[DefaultMember("Item")]
	[TypeIdentifier]
	[ComImport]
	public interface Attachments : IEnumerable
	{
		/// <summary>
		/// DispId -4 marks the COM new-enumerator member, and the custom marshaler wraps the
		/// returned IEnumVARIANT as an IEnumerator so foreach over the collection works.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(-4)]
		[return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=1.0.5000.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
		new IEnumerator GetEnumerator();

		/// <summary>
		/// The specifier is passed as a VARIANT, so the boxed value's runtime type decides the
		/// VARIANT type the server receives.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		void Remove([MarshalAs(UnmanagedType.Struct)][In] object AttachmentSpecifier);
	}

	#endregion

	#region Interface CadInputQueue

	[Guid("C58E164E-1178-11d5-A90B-000000000000")]
	[TypeIdentifier]
	[ComImport]
	public interface CadInputQueue
	{
		/// <summary>
		/// The string is marshaled as a BSTR; because the flag is Optional, a call may leave it
		/// out.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		void SendCommand([MarshalAs(UnmanagedType.BStr)][In] string Command, [Optional][In] bool TreatLikeKeyboardInput);
	}

	#endregion

	#region Interface DesignFile

	[Guid("7743AC1C-62A1-42F0-B42D-01B67A6F2E9C")]
	[TypeIdentifier]
	[ComImport]
	public interface DesignFile
	{
		/// <summary>
		/// In a ComImport interface, declaration order sets the vtable slots, so members here must
		/// not be reordered or have others inserted between them.
		/// </summary>
		string Name
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
		}

		string FullName
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
		}

		[MethodImpl(MethodImplOptions.InternalCall)]
		void Save();

		ModelReferences Models
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}
	}

	#endregion

	#region Interface ModelReference

	[Guid("D0529229-7C2D-48E0-B87C-6DFA583F47D4")]
	[TypeIdentifier]
	[ComImport]
	public interface ModelReference
	{
		Attachments Attachments
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		string Name
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
			// The setter sends the new name as a BSTR, so assigning it changes the name held by
			// the server.
			[MethodImpl(MethodImplOptions.InternalCall)]
			[param: In]
			[param: MarshalAs(UnmanagedType.BStr)]
			set;
		}

		[MethodImpl(MethodImplOptions.InternalCall)]
		void Activate();
	}

	#endregion

	#region Interface ModelReferences

	[Guid("BEA0A0D6-ACF6-4965-8666-02DFC9E1911B")]
	[TypeIdentifier]
	[ComImport]
	public interface ModelReferences : IEnumerable
	{
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(-4)]
		[return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=1.0.5000.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
		new IEnumerator GetEnumerator();

		/// <summary>
		/// The index is sent as a VARIANT, so one indexer accepts whatever key type the server
		/// handles, such as a number or a name; in C# it is named Item.
		/// </summary>
		ModelReference this[[MarshalAs(UnmanagedType.Struct)][In] object IndexOrName]
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}
	}

	#endregion

	#region Enum MsdV7Action

	[Serializable]
	[TypeIdentifier("cf9f97bf-39f2-4b8e-835c-8be9e99daf5b", "Bentley.Interop.MicroStationDGN.MsdV7Action")]
	public enum MsdV7Action
	{
		AskUser,
		UpgradeToV8,
		/// <summary>
		/// Values are AskUser 0, UpgradeToV8 1 and Workmode 3; no member has the value 2, so a cast
		/// from 2 yields an unnamed value.
		/// </summary>
		Workmode = 3
	}

	#endregion

	#region Interface Raster

	[Guid("480AE1AA-4219-4a4a-BA3B-695B7F35FCAD")]
	[TypeIdentifier]
	[ComImport]
	public interface Raster
	{
		RasterInformation RasterInformation
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}
	}

	#endregion

	#region Interface RasterInformation

	[Guid("84194223-8F2F-411e-847E-EEBC5D0EEEC6")]
	[TypeIdentifier]
	[ComImport]
	public interface RasterInformation
	{
		string FullName
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
		}

		string Name
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
		}

		ModelReference ModelReference
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		/// <summary>
		/// A bool on a COM interface marshals by default as a VARIANT_BOOL, so no MarshalAs is
		/// needed.
		/// </summary>
		bool IsFileMissing
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			get;
		}
	}

	#endregion

	#region Interface RasterManager

	[Guid("9C663BC7-BC9D-4d4e-AE6D-7294B7DAFF1C")]
	[TypeIdentifier]
	[ComImport]
	public interface RasterManager
	{
		Rasters Rasters
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}
	}

	#endregion

	#region Interface Rasters

	[Guid("5753A290-5C73-48c1-8C55-C2875EB63CDE")]
	[DefaultMember("Item")]
	[TypeIdentifier]
	[ComImport]
	public interface Rasters : IEnumerable
	{
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(-4)]
		[return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=1.0.5000.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
		new IEnumerator GetEnumerator();
	}

	#endregion
}
