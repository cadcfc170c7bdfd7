// The host's COM interop declaration Bentley.Interop.MicroStationDGN.Attachments, as 100_Bentley declares it (its copy
// leaves 100's build; the Bentley stand-in compiles it once, without the TypeIdentifier marker of an embedded copy, for every part).
using System;
using System.Collections;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Bentley.Interop.MicroStationDGN
{
	/// <summary>
	/// Members are bound by slot order, so members must not be reordered or removed here.
	/// </summary>
	[Guid("E7EAE901-F6D3-4FFE-81A9-32618052BDA2")]
	[ComImport]
	public interface Attachments : IEnumerable
	{
		/// <summary>
		/// DispId -4 is the COM enumeration member; the custom marshaler turns the returned
		/// enumerator into a .NET IEnumerator, so foreach works on this collection.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(-4)]
		[return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=1.0.5000.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
		new IEnumerator GetEnumerator();

		/// <summary>
		/// The specifier is passed as a VARIANT, so it can carry whatever kind of value the program
		/// accepts to pick the attachment.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		void Remove([MarshalAs(UnmanagedType.Struct)][In] object AttachmentSpecifier);

		int Count { get; }

		/// <summary>The attachment of this number, counted from 1 (the indexer is the default member Item).</summary>
		Attachment this[int Index] { get; }

		/// <summary>Attaches the model of the design file under the logical name (the origins are not used by the stand-in).</summary>
		Attachment Add(string FileSpecification, string ModelName, string LogicalName, string Description, ref Point3d MasterOrigin, ref Point3d ReferenceOrigin, bool TrueScale = true, bool DisplayImmediately = true);

		/// <summary>Attaches the model of the design file coincident (both origins zero), shown unless the flags leave ElementsVisible out.</summary>
		Attachment AddCoincident1(string FileSpecification, string ModelName, string LogicalName, string Description, MsdAddAttachmentFlags Flags);
	}
}
