/*
 * Declares the COM collection of models, reached through DesignFile.Models, which can be
 * enumerated with foreach.
 */
using System;
using System.Collections;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Bentley.Interop.MicroStationDGN
{
	/// <summary>
	/// GetEnumerator has DispId -4, the standard COM new-enum id. The custom marshaler wraps the
	/// returned IEnumVARIANT as an IEnumerator, and new hides IEnumerable.GetEnumerator.
	/// </summary>
	[ComImport, DefaultMember("Item"), Guid("BEA0A0D6-ACF6-4965-8666-02DFC9E1911B"), TypeIdentifier]
	public interface ModelReferences : IEnumerable
	{
		//
		// Method: GetEnumerator
		//
		[DispId(-4), MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=1.0.5000.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
		new IEnumerator GetEnumerator();
	}
}
