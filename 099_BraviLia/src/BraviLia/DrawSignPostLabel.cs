// DrawSignPostLabel: the post label shown beside the post while it is placed (declared nowhere in 099; written from
// PlacementGuide's jig, which reads its TextNodeElement after setting PeltelinSigns.PostLabelPayItem, PostLabelStation
// and PostLabelState). Its lines follow the post label settings, as LabelUtility.CreateLabelPost writes them.
using Bentley.Interop.MicroStationDGN;
using Settings = Dralelin.Properties.Settings;

namespace BraviLia
{
    internal class DrawSignPostLabel
    {
        public TextNodeElement TextNodeElement
        {
            get
            {
                SignsApp.microstation.ActiveSettings.TextStyle.NodeLineSpacing = Settings.Default.userLabelPostSpacing / PeltelinSigns.GetAnnoScale;
                var origin = SignsApp.microstation.Point3dZero();
                var rotation = SignsApp.microstation.Matrix3dIdentity();
                var textNode = SignsApp.microstation.CreateTextNodeElement1(null, ref origin, ref rotation);
                if (Settings.Default.userLabelPostPayItem)
                    textNode.AddTextLine(string.IsNullOrEmpty(PeltelinSigns.PostLabelPayItem) ? "N/A" : PeltelinSigns.PostLabelPayItem);
                if (Settings.Default.userLabelPostStation)
                    textNode.AddTextLine(string.Format("STA. {0}", string.IsNullOrEmpty(PeltelinSigns.PostLabelStation) ? "N/A" : PeltelinSigns.PostLabelStation));
                if (Settings.Default.userLabelPostState)
                    textNode.AddTextLine(string.IsNullOrEmpty(PeltelinSigns.PostLabelState) ? "N/A" : PeltelinSigns.PostLabelState);
                textNode.Level = DrawingLevels.LevelFromName(Settings.Default.userLabelPostLayer);
                return textNode;
            }
        }
    }
}
