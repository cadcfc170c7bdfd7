// Stand-in for the host's tool strip renderer (Bentley.UI.Drawing.BentleyToolStripProfessionalRenderer): the professional
// renderer, one shared instance.
using System.Windows.Forms;

namespace Bentley.UI.Drawing
{
    public class BentleyToolStripProfessionalRenderer : ToolStripProfessionalRenderer
    {
        private static BentleyToolStripProfessionalRenderer s_sharedInstance;

        public static BentleyToolStripProfessionalRenderer SharedInstance
        {
            get
            {
                if (s_sharedInstance == null)
                    s_sharedInstance = new BentleyToolStripProfessionalRenderer();
                return s_sharedInstance;
            }
        }
    }
}
