// Stand-in for the host session's active file name (Bentley.MstnPlatformNET.Session.GetActiveFileName), as 193 reads it:
// the active design file's path (empty with none open).
namespace Bentley.MstnPlatformNET
{
    public static class SessionActiveFileName
    {
        public static string GetActiveFileName(this Session session)
        {
            var file = session.GetActiveDgnFile();
            return file == null ? string.Empty : file.GetFileName();
        }
    }
}
