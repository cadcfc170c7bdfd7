// Stand-in for the host's provider of the pickers' dialogs (Bentley.GeoCoordinatesNET.IHostFormProvider).
using System.Windows.Forms;

namespace Bentley.GeoCoordinatesNET
{
    public interface IHostFormProvider
    {
        Form GetEditPropertiesForm();
        Form GetShowPropertiesForm();
        Form GetGroupPropertiesForm();
        DialogResult ShowModal(Form form);
    }
}
