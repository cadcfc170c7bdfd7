namespace CONNECTRebar
{
    internal class KeyinCommands
    {
        /// <summary>
        /// Key-in "CONNECTRebar Dialog": shows the form that picks the rebar workbook and draws its schedule
        /// into new sheet models.
        /// </summary>
        public static void Dialog(string unparsed)
        {
            SelectFileToConvertForm form = new SelectFileToConvertForm();
            form.AttachAsTopLevelForm(CONNECTRebar.Instance, false);
            form.Show();
        }
    }
}
