/*
 * Builds the XML tag tree that GeometryTagReader consumes: a GeometryTags root holding a Tags
 * list, where each Tag carries a geometryTag name and a geometryIndex. AddGeometryTag appends a
 * Tag and returns a child writer bound to that Tag. Calls on the child nest tags one level deeper,
 * mirroring the nesting of sub-linear elements. All writers created from one root share its
 * XmlDocument.
 */
using System.Linq;
using System.Xml;
using Bentley.RalmeNo.Formatting;

namespace Bentley.RalmeNo.GeometryModel
    {
    public class GeometryTagWriter : IGeometryTagWriter
        {
        XmlDocument m_xmlDocument;
        XmlElement m_tagsElement;

        internal GeometryTagWriter ()
            {
            m_xmlDocument = new XmlDocument ();

            XmlElement tagses = m_xmlDocument.CreateElement ("GeometryTags");
            m_xmlDocument.AppendChild (tagses);

            XmlElement tagsElement = CreateTagsElement (m_xmlDocument);
            tagses.AppendChild (tagsElement);
            // Kept so that every top-level AddGeometryTag appends to the same Tags list.
            m_tagsElement = tagsElement;
            }

        public IGeometryTagWriter AddGeometryTag (string geometryTag, int geometryIndex)
            {
            XmlElement tagElement = CreateTagElement (m_xmlDocument, geometryTag, geometryIndex);
            m_tagsElement.AppendChild (tagElement);

            // Returning a child writer instead of this one lets callers chain into nested tags; to
            // add a sibling, call the original writer again.
            return new GeometryTagWriterElement (m_xmlDocument, tagElement);
            }

        public string GetTagString ()
            {
            return m_xmlDocument.OuterXml;
            }

        internal static XmlElement CreateTagsElement (XmlDocument document)
            {
            XmlElement tagsElement = document.CreateElement ("Tags");
            return tagsElement;
            }

        internal static XmlElement CreateTagElement (XmlDocument document, string geometryTag, int geometryIndex)
            {
            XmlElement tagElement = document.CreateElement ("Tag");
            XmlAttribute attribute = document.CreateAttribute ("geometryTag");
            attribute.Value = geometryTag;
            tagElement.Attributes.Append (attribute);
            attribute = document.CreateAttribute ("geometryIndex");
            attribute.Value = geometryIndex.ToString ();
            tagElement.Attributes.Append (attribute);

            return tagElement;
            }
        }

    public class GeometryTagWriterElement : IGeometryTagWriter
        {
        XmlDocument m_xmlDocument;
        XmlElement m_parentElement;
        XmlElement m_tagsElement;

        internal GeometryTagWriterElement (XmlDocument document, XmlElement parentElement)
            {
            m_xmlDocument = document;
            m_parentElement = parentElement;
            }

        public IGeometryTagWriter AddGeometryTag (string geometryTag, int geometryIndex)
            {
            // The Tags list under a Tag is created only on the first nested tag, so leaf Tags stay
            // empty elements.
            if (m_tagsElement == null)
                {
                m_tagsElement = GeometryTagWriter.CreateTagsElement (m_xmlDocument);
                m_parentElement.AppendChild (m_tagsElement);
                }
            XmlElement tagElement = GeometryTagWriter.CreateTagElement (m_xmlDocument, geometryTag, geometryIndex);

            m_tagsElement.AppendChild (tagElement);

            return new GeometryTagWriterElement (m_xmlDocument, tagElement);
            }

        public string GetTagString ()
            {
            // Returns only this Tag's nested Tags subtree, or null when nothing was added beneath
            // it; the full document comes from the root writer.
            return m_tagsElement?.OuterXml;
            }
        }
    }
