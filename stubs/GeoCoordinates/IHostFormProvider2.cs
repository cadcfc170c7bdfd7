// Stand-in for the host's provider of the pickers' dialogs with the datum and ellipsoid editors
// (Bentley.GeoCoordinatesNET.IHostFormProvider2).
using System.Windows.Forms;

namespace Bentley.GeoCoordinatesNET
{
    public interface IHostFormProvider2 : IHostFormProvider
    {
        Form GetEditDatumsForm();
        Form GetEditDatumForm();
        Form GetEditEllipsoidsForm();
        Form GetEditEllipsoidForm();
    }
}
