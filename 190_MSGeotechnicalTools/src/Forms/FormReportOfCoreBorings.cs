// The Report of Core Borings dialog (MSGeotechnicalTools.Forms.FormReportOfCoreBorings): the controls the report reads
// its choices from; OK and Cancel close it with their results.
using System.Windows.Forms;

namespace MSGeotechnicalTools.Forms
{
    public partial class FormReportOfCoreBorings : Form
    {
        public FormReportOfCoreBorings()
        {
            InitializeComponent();
        }
    }
}
