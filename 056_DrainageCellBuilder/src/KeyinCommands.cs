namespace DrainageCellBuilder
{
    /// <summary>Key-ins: Open shows the cell builder; Admin shows it with the symbology settings open for change.</summary>
    internal static class KeyinCommands
    {
        public static void Open(string unparsed)
        {
            DrainageStructure.ShowMainForm(false);
        }

        public static void Admin(string unparsed)
        {
            DrainageStructure.ShowMainForm(true);
        }
    }
}
