namespace PlaceBlockGroup.ProjectWise
{
    /// <summary>Document-server paths turned into local files.</summary>
    internal static class PWUtility
    {
        /// <summary>
        /// The local copy of the document the server path names; empty when it cannot be copied out, after reporting the
        /// bridge's message under the caller's name.
        /// </summary>
        public static string PWPathToLocalFileSpec(string pwPath, string caller)
        {
            string local = pwbridge.net.PwBridge.CopyOutDocument(pwPath);
            if (string.IsNullOrEmpty(local))
                Active.PWErrorMessages(caller);
            return local;
        }
    }
}
