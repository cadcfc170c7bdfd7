// Stand-in for the civil engine's native Bentley::Cif::SDK::SchemaStorage: where a civil schema of a file is kept.
namespace Bentley.Cif.SDK
{
    public enum SchemaStorage
    {
        Internal = 0,
        External = 1,
    }
}
