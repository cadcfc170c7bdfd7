// Stand-in for the host's design file view groups (Bentley.DgnPlatformNET.DgnFile.GetViewGroups), as 193 reads them.
namespace Bentley.DgnPlatformNET
{
    public static class DgnFileViewGroups
    {
        public static ViewGroupCollection GetViewGroups(this DgnFile file)
        {
            return new ViewGroupCollection(file.Data);
        }
    }
}
