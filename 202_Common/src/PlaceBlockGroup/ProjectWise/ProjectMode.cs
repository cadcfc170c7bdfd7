namespace PlaceBlockGroup.ProjectWise
{
    /// <summary>Tells a document-server path (pw:…) from a file-system path.</summary>
    internal static class ProjectMode
    {
        public static bool IsPWMode(string path)
        {
            return !string.IsNullOrEmpty(path) && path.TrimStart().StartsWith("pw:", System.StringComparison.OrdinalIgnoreCase);
        }
    }
}
