// Member of this assembly's element holder that the geometry model reads and writes and no file holds: the
// class of the held element (primary, construction, ...; the host's element class number). It lives in the host's
// native element descriptor, so it is declared without a body as the other native halves (NativeHalves.cs) are.
using System.Runtime.CompilerServices;
using System.Security;

namespace Bentley.RalmeNo.Dgn
{
    public partial class ElementHolder
    {
        public extern int ElementClass
        {
            [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
            get;
            [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
            set;
        }
    }
}
