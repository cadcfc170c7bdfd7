/*
 * Reads and writes, with XmlSerializer, a list of companies, each holding named products, in the
 * shape <CADDPlatforms><Company name="..."><Product name="..."/></Company></CADDPlatforms>. The
 * list can be loaded from a file on disk or from an XML resource embedded in the running assembly,
 * and it can be written back to a file.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml.Serialization;
using System.Windows.Forms;
using System.Reflection;
// PELTELIN namespaces
using PELTELIN.CADD.Common;
using PELTELIN.CADD.Civil3D;
using PELTELIN.CADD.Common.Xml;


namespace CreateProject
{
    [XmlRoot("CADDPlatforms")]
    public class CADDPlatformsXml
    {
        /// <summary>
        /// Serialize the CADDPlatformsXmlData object to the specified XML file.
        /// </summary>
        /// <param name="caddPlatforms"></param>
        /// <param name="outputFilePath"></param>
        public static void SerializeCADDPlatformsXml(CADDPlatformsXml caddPlatforms, String outputFilePath)
        {
            XmlSerializer s = new XmlSerializer(typeof(CADDPlatformsXml));
            // StreamWriter creates the file, or overwrites an existing one, so the previous
            // contents are replaced rather than merged.
            using (TextWriter w = new StreamWriter(outputFilePath))
            {
                s.Serialize(w, caddPlatforms);
            }
        }

        /// <summary>
        /// Deserialize the CADDPlatformsXmlData object from the specified XML file.
        /// </summary>
        /// <param name="caddPlatformsFile"></param>
        /// <returns></returns>
        public static CADDPlatformsXml DeserializeCADDPlatformsXml(String caddPlatformsFile)
        {
            XmlSerializer deserializer = new XmlSerializer(typeof(CADDPlatformsXml));
            CADDPlatformsXml result = null;

            FileInfo fileInfo = new FileInfo(caddPlatformsFile);
            // A missing file is not an error here: the method returns null, so callers must check
            // for null before using the result.
            if (fileInfo.Exists)
            {
                using (FileStream stream = new FileStream(caddPlatformsFile, FileMode.Open, FileAccess.Read))
                {
                    result = (CADDPlatformsXml)deserializer.Deserialize(stream);
                }
            }

            return result;
        }

        /// <summary>
        /// Deserialize the CADDPlatformsXmlData object from the embedded XML resource.
        /// </summary>
        /// <returns></returns>
        public static CADDPlatformsXml DeserializeCADDPlatformsXml()
        {
            CADDPlatformsXml result = null;

            Assembly assem = Assembly.GetExecutingAssembly();
            // The resource name is the assembly name plus ".CADDPlatforms.xml". For an assembly
            // named CreateProject, the resource looked up is "CreateProject.CADDPlatforms.xml".
            System.IO.Stream input = assem.GetManifestResourceStream(assem.GetName().Name + ".CADDPlatforms.xml");
            XmlSerializer deserializer = new XmlSerializer(typeof(CADDPlatformsXml));

            result = (CADDPlatformsXml)deserializer.Deserialize(input);

            return result;
        }

        #region Local variables

        /// <summary>
        /// XmlElement on a list writes each Company as a repeated element directly under the root,
        /// with no wrapping list element.
        /// </summary>
        [XmlElement("Company")]
        public List<Company> Companies = new List<Company>();
        #endregion

    }

    [Serializable]
    public class Company
    {
        /// <summary>
        /// The name is stored as an attribute, so it reads as &lt;Company name="..."&gt;.
        /// </summary>
        [XmlAttribute("name")]
        public string CompanyName { get; set; } = "";

        /// <summary>
        /// Products repeat as &lt;Product&gt; elements directly inside their Company.
        /// </summary>
        [XmlElement("Product")]
        public List<Product> Products = new List<Product>();

    }
    [Serializable]
    public class Product
    {
        [XmlAttribute("name")]
        public string ProductName { get; set; } = "";
    }

}
