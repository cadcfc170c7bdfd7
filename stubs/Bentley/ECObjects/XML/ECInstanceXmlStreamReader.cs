// Stand-in for the host's EC instance XML reader (Bentley.ECObjects.XML.ECInstanceXmlStreamReader): reads what
// ECInstanceXmlStreamWriter wrote into a new instance of the given class.
using System;
using System.IO;
using System.Xml.Linq;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.XML
{
    public class ECInstanceXmlStreamReader : IDisposable
    {
        private readonly Stream stream;

        public ECInstanceXmlStreamReader(Stream stream)
        {
            this.stream = stream;
        }

        public IECInstance Deserialize(IECClass ecClass)
        {
            XElement root = XDocument.Load(stream).Root;
            if (root == null || root.Name.LocalName != ecClass.Name)
                throw new InvalidDataException("The file holds no " + ecClass.Name + " instance.");
            IECInstance instance = ecClass.CreateInstance();
            foreach (XElement element in root.Elements())
            {
                IECPropertyValue value = instance.GetPropertyValue(element.Name.LocalName);
                if (value != null)
                    ReadValue(element, value);
            }
            return instance;
        }

        private static void ReadValue(XElement element, IECPropertyValue value)
        {
            IECArrayValue array = value as IECArrayValue;
            IECStructValue structValue = value as IECStructValue;
            if (array != null)
            {
                foreach (XElement item in element.Elements("Item"))
                    ReadValue(item, array.Add());
            }
            else if (structValue != null)
            {
                foreach (XElement member in element.Elements())
                    ReadValue(member, structValue[member.Name.LocalName]);
            }
            else
            {
                value.StringValue = element.Value;
            }
        }

        public void Dispose()
        {
            stream.Dispose();
        }
    }
}
