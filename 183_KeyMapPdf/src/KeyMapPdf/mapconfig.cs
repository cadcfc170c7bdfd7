/*
 * Section.Initialize reads the same settings file as KeyMapConfig and fills its own static offset
 * and size from the mapConfigSection element. Values are parsed with the invariant culture, so a
 * value like 0.5 reads the same under any system locale. It returns 1; a missing element leads to
 * a NullReferenceException, and a missing or non-numeric attribute leads to a FormatException.
 */
using KeyMapPdf.BELTALOR.Helpers;
using System.Globalization;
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

                MapOffset.X = double.Parse(mapOffset.GetAttribute("x"), CultureInfo.InvariantCulture);
                MapOffset.Y = double.Parse(mapOffset.GetAttribute("y"), CultureInfo.InvariantCulture);
                MapOffset.Z = double.Parse(mapOffset.GetAttribute("z"), CultureInfo.InvariantCulture);
                MapSize.Inches = double.Parse(mapSize.GetAttribute("inches"), CultureInfo.InvariantCulture);
                return 1;
            }
        }
    }
}
