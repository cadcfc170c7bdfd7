// Stand-in for the document-management bridge (pwbridge.net.PwBridge): no document server is reachable here, so
// Initialize fails, no document is copied out, and ErrorMessage tells why.
namespace pwbridge.net
{
    public static class PwBridge
    {
        private static string lastError = string.Empty;

        /// <summary>Connects to the document server; false (with the reason in ErrorMessage) when it cannot.</summary>
        public static bool Initialize()
        {
            lastError = "No ProjectWise server is available";
            return false;
        }

        /// <summary>The local copy of a document given by its server path; empty (with the reason in ErrorMessage) when
        /// it cannot be copied out.</summary>
        public static string CopyOutDocument(string documentPath)
        {
            lastError = "No ProjectWise server is available to copy out " + documentPath;
            return string.Empty;
        }

        /// <summary>The text of the last error.</summary>
        public static string ErrorMessage()
        {
            return lastError;
        }
    }
}
