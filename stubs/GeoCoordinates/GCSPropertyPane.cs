// Stand-in for the host's coordinate system property pane (Bentley.GeoCoordinatesNET.GCSPropertyPane): the EC property
// pane showing a coordinate system's properties (CoordSys) through its EC model.
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.UI;
using Bentley.UI.Controls.WinForms;

namespace Bentley.GeoCoordinatesNET
{
    public class GCSPropertyPane : ECPropertyPane
    {
        private readonly GCSECObjectModel model;
        private BaseGCS coordSys;

        public GCSPropertyPane(object host, GCSECObjectModel model, string name)
            : base(host, null, null, name, false, false, true, null, 0)
        {
            this.model = model;
        }

        public GroupPanel.GroupLayoutPreset LayoutPreset { get; set; }

        /// <summary>The coordinate system shown; null shows nothing.</summary>
        public BaseGCS CoordSys
        {
            get { return coordSys; }
            set
            {
                coordSys = value;
                ECInstanceListSet set = new ECInstanceListSet();
                if (value != null)
                    set.Add(new ECInstanceList { model.GetCoordinateSystemProperties(value) });
                SetInstanceListSet(set);
            }
        }
    }
}
