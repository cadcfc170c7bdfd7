using System.Windows.Forms;

namespace MELTARAQuantityReportsConverter;

/// <summary>
/// The converter's window, opened by Keyins.OpenQuantityReportsConverter. Nothing in the add-in says what it holds
/// yet, so it is the plainest form: its title.
/// </summary>
public class MainForm : Form
{
    public MainForm()
    {
        Text = "MELTARA Quantity Reports Converter";
    }
}
