// Stand-in for the host's DgnTextStyle(name, file) constructor (099_BraviLia makes an unnamed style when its label style
// is not found): a new style of that name, not yet added to the file, with the active text size (1 by 1).
namespace Bentley.DgnPlatformNET
{
    public partial class DgnTextStyle
    {
        public DgnTextStyle(string name, DgnFile file) : this(name, "1;1")
        {
        }
    }
}
