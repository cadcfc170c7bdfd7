// Stand-in for the host's dialog usage tracking (Bentley.UI.Attributes.DialogInformation): the product's usage
// reporting is not rebuilt; opening a dialog is printed with its tracking id.
using System.Windows.Forms;
using Bentley.Host;

namespace Bentley.UI.Attributes
{
    public static class DialogInformation
    {
        public static void FeatureTrackOpen(Form form)
        {
            object[] attributes = form.GetType().GetCustomAttributes(typeof(DialogInformationAttribute), true);
            if (attributes.Length > 0)
                HostRuntime.Print("[Dialog] " + ((DialogInformationAttribute)attributes[0]).EnglishTitle + " opened");
        }
    }
}
