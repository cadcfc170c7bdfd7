/*
 * Loads KeyMapPdf.Settings.xml from the assembly's folder into static fields: a list of key map
 * types and three integer scales. Initialize must run before those fields are read, since they
 * stay null until then, and each call replaces them with fresh objects. It always returns 1; a
 * missing file or element, or a non-integer scale, surfaces as an exception instead.
 */
using KeyMapPdf.BELTALOR.Helpers;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using System.Xml;
using Bentley.Interop.MicroStationDGN;

namespace KeyMapPdf
{
    class KeyMapConfig
    {
        public static List<KeyMapType> KeyMapTypes;
        public static MapOffset MapOffset;
        public static MapSize MapSize;
        public static KeyMapScales KeyMapScales;

        static KeyMapConfig()
        {
            
        }

        public static int Initialize()
        {
            KeyMapTypes = new List<KeyMapType>();
            MapOffset = new MapOffset();
            MapSize = new MapSize();
            // MapOffset and MapSize are only created here, never filled; MapConfig.Section loads
            // those values into its own fields.
            KeyMapScales = new KeyMapScales();

            XmlDocument doc = new XmlDocument();

            XmlReader xmlReader = XmlReader.Create(Path.GetDirectoryName(new AssemblyHelper().GetAssembly().Location) + @"\" + "KeyMapPdf.Settings.xml");
            doc.Load(xmlReader);

            xmlReader.Close();

            XmlElement root = doc["keyMapPdf"];

            XmlNode node = root["keyMapTypes"];
            XmlNode scale = root["keyMapScales"];
            foreach (XmlNode n in node.ChildNodes)
            {
                // Only element children become types, so comments and whitespace are skipped; a
                // missing attribute yields an empty string.
                if (n is XmlElement)
                {
                    XmlElement e = n as XmlElement;
                    KeyMapType ms = new KeyMapType();
                    ms.Code = e.GetAttribute("code");
                    ms.Display = e.GetAttribute("display");
                    ms.StandardCell = e.GetAttribute("standard_cell");
                    ms.FederalCell = e.GetAttribute("federal_cell");
                    KeyMapTypes.Add(ms);
                }
            }

            // int.Parse here uses the current culture.
            KeyMapScales.Small.Value = int.Parse(scale["small"].GetAttribute("value"));
            KeyMapScales.Medium.Value = int.Parse(scale["medium"].GetAttribute("value"));
            KeyMapScales.Large.Value = int.Parse(scale["large"].GetAttribute("value"));
            return 1;
        }
    }
}
