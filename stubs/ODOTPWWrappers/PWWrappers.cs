// Stand-in for the document-management client API wrappers (ODOTPWWrappers.PWWrappers): with no server to reach, the
// save dialog saves nothing (0) and a project's path is not found (false).
using System;
using System.Text;

namespace ODOTPWWrappers
{
    public static class PWWrappers
    {
        public static int aaApi_SaveDocumentDlg2(IntPtr hWndParent, string title, uint flags, ref int projectId, ref int documentId,
            string sourceFile, string fileName, string name, string description, string filter, IntPtr reserved1, IntPtr reserved2,
            StringBuilder outPath, int outPathLength)
        {
            return 0;
        }

        public static bool aaApi_GetProjectNamePath2(int projectId, bool useDescription, char separator, StringBuilder path, int pathLength)
        {
            return false;
        }
    }
}
