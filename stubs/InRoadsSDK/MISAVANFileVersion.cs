// Stand-in for the legacy civil SDK's native alignment file version code MISAVANFileVersion (namespace
// Bentley.InRoads.Sdk); the SDK casts it to its own AlignmentFileVersion by value.
namespace Bentley.InRoads.Sdk
{
    public enum MISAVANFileVersion
    {
        Unknown = 0,
    }
}
