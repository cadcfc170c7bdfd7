using System.Windows.Forms;

namespace Bentley.RalmeNo.UI.Controls
    {
    /// <summary>
    /// One page of a wizard form: a panel with the title the wizard shows for it.
    /// </summary>
    public class WizardPage : Panel
        {
        public string PageTitle { get; set; }
        }
    }
