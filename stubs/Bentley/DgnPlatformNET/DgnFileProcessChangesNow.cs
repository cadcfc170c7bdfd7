// Stand-in for the host's one-argument write of a design file's changes (Bentley.DgnPlatformNET.DgnFile.ProcessChanges(reason)):
// the changes written now, as the two-argument member writes them.
namespace Bentley.DgnPlatformNET
{
    public static class DgnFileProcessChangesNow
    {
        extension(DgnFile file)
        {
            public StatusInt ProcessChanges(DgnSaveReason reason)
            {
                return file.ProcessChanges(reason, System.DateTime.Now);
            }
        }
    }
}
