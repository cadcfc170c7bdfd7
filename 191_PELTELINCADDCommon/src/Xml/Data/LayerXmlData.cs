/*
 * Lists layer names for one file, read and written whole with XmlSerializer. Each name is a
 * <Layer> element with a LayerName attribute, and the root carries a FileName attribute.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Resources;
using System.Xml.Serialization;

namespace PELTELIN.CADD.Common.Xml.Data
{
    [Serializable]
    [XmlRoot("LayerXmlData")]
    public class LayerXmlData
    {
        [XmlAttribute("FileName")]
        public string FileName { get; set; } = "";
        [XmlElement("Layer")]
        public List<PELTELINLayer> LayerNames = new List<PELTELINLayer>();

        public static LayerXmlData DeserializeLayerXmlData(string filePath)
        {
            LayerXmlData xmlData = null;
            XmlSerializer ser = new XmlSerializer(typeof(LayerXmlData));
            // Throws FileNotFoundException when the path does not exist.
            using (FileStream fs = new FileStream(filePath, FileMode.Open))
            {
                xmlData = (LayerXmlData)ser.Deserialize(fs);
            }

            return xmlData;
        }
        public static void SerializeLayerXmlData(LayerXmlData layerXmlData, string filePath)
        {
            XmlSerializer ser = new XmlSerializer(typeof(LayerXmlData));
            // Creates the target file or overwrites an existing one.
            using (TextWriter writer = new StreamWriter(filePath))
            {
                ser.Serialize(writer, layerXmlData);
            }
        }

    }

    [Serializable]
    public class PELTELINLayer
    {
        [XmlAttribute("LayerName")]
        public string LayerName { get; set; } = "";
    }
}
