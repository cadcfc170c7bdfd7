using System.Windows.Forms;

namespace CADDtoGISLevels
{
    /// <summary>
    /// Lists the sheets that failed (file, model, message) after a run.
    /// </summary>
    public partial class FormErrors : Form
    {
        public FormErrors()
        {
            InitializeComponent();
        }
    }
}
