/*
 * Root of the entity-manager category file, read and written whole with XmlSerializer. Its
 * Category elements hold trees of CategoryXmlData nodes, and the items in those trees are
 * ItemXmlData.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Resources;
using System.Xml.Serialization;

namespace PELTELIN.CADD.Common.Xml.Data
{
    [Serializable]
    [XmlRoot("EntityManagerItemXmlData")]
    public class EntityManagerItemXmlData
    {
        [XmlElement("Category")]
        public List<CategoryXmlData> Categories = new List<CategoryXmlData>();

        public static EntityManagerItemXmlData DeserializeEntityManagerItemXmlData(string filePath)
        {
            EntityManagerItemXmlData xmlData = null;
            XmlSerializer ser = new XmlSerializer(typeof(EntityManagerItemXmlData));
            // FileMode.Open throws FileNotFoundException when the file is missing. The using block
            // disposes the stream even if deserialization throws.
            using (FileStream fs = new FileStream(filePath, FileMode.Open))
            {
                xmlData = (EntityManagerItemXmlData)ser.Deserialize(fs);
            }

            return xmlData;
        }
        public static void SerializeEntityManagerItemXmlData(EntityManagerItemXmlData entityManagerItemXmlData, string filePath)
        {
            XmlSerializer ser = new XmlSerializer(typeof(EntityManagerItemXmlData));
            // StreamWriter creates the file or overwrites an existing one, writing UTF-8.
            using (TextWriter writer = new StreamWriter(filePath))
            {
                ser.Serialize(writer, entityManagerItemXmlData);
            }
        }

    }
}
