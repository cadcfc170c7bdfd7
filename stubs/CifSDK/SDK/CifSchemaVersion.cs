// Stand-in for the civil engine's native Bentley::Cif::SDK::CifSchemaVersion record: a civil schema's version parts,
// its storage and the schema information; IsEmpty is native and declared without a body.
using System.Runtime.CompilerServices;
using System.Security;

namespace Bentley.Cif.SDK
{
    public struct CifSchemaVersion
    {
        public int major;
        public int minor;
        public int revision;
        public int subRevision;
        public SchemaStorage storage;
        public CifSchemaInfo schemaInfo;

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public extern bool IsEmpty();
    }
}
