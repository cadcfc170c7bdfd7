/*
 * Holds an XML string as a model entity and copies it into DOM elements. The string is stored as
 * given. SetXmlElement parses it on each call and copies the root's attributes and inner XML onto
 * a caller's element. ReplaceXmlElement uses that to swap a named element under a parent for a
 * freshly filled one.
 */
using System.Xml;
using Bentley.RalmeNo.Geometry.ParametricCell;
using Bentley.RalmeNo.GeometryModel.EC;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner
{
        public class XMLFragment : Entity
        {
                /// <summary>
                /// Starts empty, so SetXmlElement and ReplaceXmlElement do nothing until a value is
                /// set.
                /// </summary>
                private string m_value = "";

                /// <summary>
                /// Constructor.
                /// </summary>
                protected XMLFragment()
                { }

                internal static XMLFragment Create()
                {
                        return new XMLFragment();
                }

                /// <summary>
                /// Constructor.
                /// </summary>
                public XMLFragment(string value)
                {
                        m_value = value;
                }

                public XMLFragment(XMLFragment existingXMLFragment)
                {
                        m_value = existingXMLFragment.Value;
                }

                /// <summary>
                /// Gets the value.
                /// </summary>
                public string Value
                {
                        get { return m_value; }
                        internal set { m_value = value; }
                }

                //
                // Summary:
                //     Sets the value to the xmlFragment.
		// Parameter:
		//     xmlFragment:
		//      An XmlFragment.
                public virtual void SetValue(string xmlFragment)
                {
                        // The base version only stores the string, without parsing it.
                        Value = xmlFragment; 
                }
		
		
		
		public void SetXmlElement(XmlElement ele)
		{
		    if(!string.IsNullOrEmpty(Value))
		    {
		        XmlDocument doc = new XmlDocument();
		        doc.LoadXml(Value);
		        // The root's own name is not copied, so the target keeps its name. Example: the
		        // value <A x="1"><B/></A> copied into <StartTemplate> gives <StartTemplate
		        // x="1"><B/></StartTemplate>. If the first child is not an element, such as an XML
		        // declaration, nothing is copied.
		        XmlElement fragEle = doc.FirstChild as XmlElement;
		        if (null != fragEle)
		        {
		            foreach (XmlAttribute attribute in fragEle.Attributes)
		            {
		                // Attributes already on ele that the root lacks are kept.
		                ele.SetAttribute(attribute.Name, attribute.Value);
		            }

		            ele.InnerXml = fragEle.InnerXml;
		        }
		    }
		}

                //
                // Summary:
                //     Replaces the element with the given name in the parentEle with this XMLFragment.
		// Parameters:
		//     doc:
		//      an XML document.
		//
		//     parentEle:
		//      parent element of this XMLFragment.
		//
		//     name:
		//      The name of this XMLFragment.
                internal void ReplaceXmlElement(XmlDocument doc, XmlElement parentEle, string name)
                {
                    if (!string.IsNullOrEmpty(Value))
		    {
    			// GetElementsByTagName searches all descendants, but ReplaceChild needs the first
    			// match to be a direct child of parentEle.
    			XmlNodeList nodeList = parentEle.GetElementsByTagName(name);
    			if (nodeList.Count > 0)
    			{
    			    // Created in doc, which must also own parentEle for the replace to succeed.
    			    XmlElement eleEle = doc.CreateElement(name);
    			    SetXmlElement(eleEle);
    			    parentEle.ReplaceChild(eleEle, nodeList[0]);
    			}
    		    }
                }
        }
}
