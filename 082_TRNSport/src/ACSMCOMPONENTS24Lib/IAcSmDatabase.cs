/*
 * COM interop declaration of a database component that returns its sheet set and takes lock and
 * unlock calls, each given an object marshalled as IUnknown.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace ACSMCOMPONENTS24Lib{
	[ComImport]
	[Guid("D36738FC-9364-43E9-BE78-865E87B32661")]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	[TypeIdentifier]
	public interface IAcSmDatabase : IAcSmComponent {
		[MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.Interface)]
		AcSmSheetSet	 GetSheetSet();
		[MethodImpl(MethodImplOptions.InternalCall)]
		void			 LockDb( [In] [MarshalAs(UnmanagedType.IUnknown)] object pObject );
		/// <summary>
		/// A caller that omits bCommit passes true.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		void			 UnlockDb( [In] [MarshalAs(UnmanagedType.IUnknown)] object pObject, [In] bool bCommit = true );
	}
}
