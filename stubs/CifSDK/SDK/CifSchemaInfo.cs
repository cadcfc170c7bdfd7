// Stand-in for the civil engine's native Bentley::Cif::SDK::CifSchemaInfo record: the date (in ticks) and the
// null-terminated names that describe the program that wrote a civil schema.
namespace Bentley.Cif.SDK
{
    public unsafe struct CifSchemaInfo
    {
        public ulong schemaDate;
        public fixed char dllVersionNumber[64];
        public fixed char exeName[260];
        public fixed char versionName[64];
    }
}
