// Stand-in for the host's view group copy options (Bentley.DgnPlatformNET.ViewGroupCopyOptions): the copy's name.
namespace Bentley.DgnPlatformNET
{
    public class ViewGroupCopyOptions
    {
        public string NewName { get; set; }
    }
}
