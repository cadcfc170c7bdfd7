// Stand-in for the host's EC search options (Bentley.DgnPlatformNET.DgnEC.FindInstancesScopeOption): which holders are
// searched and whether referenced files are.
namespace Bentley.DgnPlatformNET.DgnEC
{
    public class FindInstancesScopeOption
    {
        public FindInstancesScopeOption(DgnECHostType hostType, bool searchReferences)
        {
            HostType = hostType;
            SearchReferences = searchReferences;
        }

        public DgnECHostType HostType { get; }
        public bool SearchReferences { get; }
        /// <summary>Whether instances on public children (cell members) are found too; the stand-in finds those of every element of the model.</summary>
        public bool SearchPublicChildren { get; set; }
    }
}
