// Stand-in for the document-management client helpers (ODOTPWWrappers.PWHelpers): with no server to reach, a folder's
// address is not found (null).
namespace ODOTPWWrappers
{
    public static class PWHelpers
    {
        public static string getPWFolderAddress(int folderId)
        {
            return null;
        }
    }
}
