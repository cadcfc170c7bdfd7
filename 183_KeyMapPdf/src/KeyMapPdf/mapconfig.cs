using KeyMapPdf.BELTALOR.Helpers;
using System.IO;
using System.Windows.Forms;
using System.Xml;

namespace KeyMapPdf
{
    class MapConfig
    {
        public static class Section
        {
            public static MapOffset MapOffset;
            public static MapSize MapSize;

            public static int Initialize()
            {
                MapOffset = new MapOffset();
                MapSize = new MapSize();

                XmlDocument doc = new XmlDocument();

                XmlReader xmlReader = XmlReader.Create(Path.GetDirectoryName(new AssemblyHelper().GetAssembly().Location) + @"\" + "KeyMapPdf.Settings.xml");
                doc.Load(xmlReader);

                xmlReader.Close();

                XmlElement keyMapPdf = doc["keyMapPdf"];
                XmlElement mapConfigSection = keyMapPdf["mapConfigSection"];
                XmlElement mapOffset = mapConfigSection["mapOffset"];
                XmlElement mapSize = mapConfigSection["mapSize"];

                MapOffset.X = double.Parse(mapOffset.GetAttribute("x"));
                MapOffset.Y = double.Parse(mapOffset.GetAttribute("y"));
                MapOffset.Z = double.Parse(mapOffset.GetAttribute("z"));
                MapSize.Inches = double.Parse(mapSize.GetAttribute("inches"));
                return 1;
            }
        }
    }
}
