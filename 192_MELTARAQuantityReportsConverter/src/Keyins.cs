/*
 * Each call creates a new MainForm and shows it without blocking, replacing the form in the static
 * field. The argument is ignored.
 */
using System.Windows.Forms;

namespace MELTARAQuantityReportsConverter
{
    public sealed class Keyins
    {
        public static MainForm mainForm;

        public static void OpenQuantityReportsConverter(string unparsed)
        {
            mainForm = new MainForm();
            mainForm.Show();
        }
    }
}
