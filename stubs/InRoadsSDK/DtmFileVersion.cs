// Stand-in for the legacy civil SDK's native surface file version holder DtmFileVersion (namespace Bentley.InRoads.Sdk)
// and its code; the SDK casts the code to its own FileVersion by value.
namespace Bentley.InRoads.Sdk
{
    public static class DtmFileVersion
    {
        public enum DtmFileVersionEnum
        {
            Unknown = 0,
        }
    }
}
