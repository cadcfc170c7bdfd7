// Stand-in for the host's writer of EC instances into an XML stream (Bentley.ECObjects.XML.ECInstanceXmlWriter), for
// 005_BentleyRalmeNoDgn's manipulator preferences: the instance's element as ECInstanceXmlStringWriter writes it, written
// at the writer's position.
using System.Xml;
using System.Xml.Linq;
using Bentley.ECObjects.Instance;

namespace Bentley.ECObjects.XML
{
    public class ECInstanceXmlWriter
    {
        public void Serialize(XmlWriter writer, IECInstance instance)
        {
            XElement.Parse(new ECInstanceXmlStringWriter().Serialize(instance)).WriteTo(writer);
        }
    }
}
