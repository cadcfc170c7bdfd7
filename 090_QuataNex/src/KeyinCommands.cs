namespace QuataNex
{
    /// <summary>
    /// The add-in's key-in: shows the copy reference levels window.
    /// </summary>
    internal class KeyinCommands
    {
        public static void Dialog(string unparsed)
        {
            CopyLevelReferenceForm form = new CopyLevelReferenceForm();
            form.Show();
        }
    }
}
