using System.Globalization;
using System.Linq;
using System.Xml;
using Bentley.RalmeNo.Geometry.ParametricCell;
using Bentley.RalmeNo.GeometryModel.EC;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Bentley.Civil.RoadwayDesigner;
using Bentley.DgnPlatformNET;
using Bentley.GeometryNET;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner
{
    /// <summary>
    /// A corridor drop whose cross-section changes from StartTemplate to StopTemplate. Its state
    /// lives in an XMLFragment whose TransitionLine elements join a point of the start template
    /// (point1) to a point of the stop template (point2).
    /// </summary>
    public class Transition : CorridorDrop
    {
        /// <summary>
        /// Tag written on the partial horizontal rule by the full constructor, so that rule can be
        /// recognised as belonging to a transition.
        /// </summary>
        public static readonly System.Guid TAG_TransitionRule = new System.Guid("{73B01D14-31D9-4804-B729-6803075BCD65}");
        private IObjectHolder m_startTemplateHolder = new ObjectHolder();
        private IObjectHolder m_stopTemplateHolder = new ObjectHolder();
        private IObjectHolder m_xmlFragmentHolder = new ObjectHolder();

        /// <summary>
        /// Constructor.
        /// </summary>
        private Transition()
            : base(false)
        { }

        /// <summary>
        /// Constructor with control whether to assign a new syncid.
        /// </summary>
        /// <param name="assignNewSyncId">Indicate whether to assign a new syncid.</param>
        protected internal Transition(bool assignNewSyncId)
            : base(assignNewSyncId)
        { }

        /// <summary>
        /// Factory for the persistence layer; it builds an empty instance and does not assign a new
        /// sync id.
        /// </summary>
        internal static Transition Create()
        {
            return new Transition();
        }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="civilModel">a related CivilModel object.</param>
        /// <param name="corridor">a given Corridor, whose geometric space is used by this transition.</param>
        /// <param name="horizontalReference">a LinearEntity object which will be used as the alignment of the given Corridor.</param>
        /// <param name="distanceDefinition">a DistanceDefinition object.</param>
        /// <param name="interval">the interval DistanceEntry.</param>
        /// <param name="startTemplate">the start Template.</param>
        /// <param name="stopTemplate">the stop Template.</param>
        /// <param name="description">the description of this transition.</param>
        internal Transition(CivilModel civilModel, Corridor corridor, LinearEntity horizontalReference, DistanceDefinition distanceDefinition, DistanceEntry interval, Template startTemplate, Template stopTemplate, string description)
            : base(civilModel, corridor.GeometricSpace, horizontalReference, distanceDefinition, interval, description)
        {
            this.StartTemplate = startTemplate;
            this.StopTemplate = stopTemplate;
            // PartialHorizontalRule must already exist when this runs, so it relies on the base
            // constructor having created it.
            this.PartialHorizontalRule.SetTag(TAG_TransitionRule);
        }

        /// <summary>
        /// Gets the starting template.
        /// </summary>
        public Template StartTemplate
        {
            get { return m_startTemplateHolder.ObjectReference as Template; }
            internal set { m_startTemplateHolder.ObjectReference = value; }
        }

        /// <summary>
        /// Gets the stopping template.
        /// </summary>
        public Template StopTemplate
        {
            get { return m_stopTemplateHolder.ObjectReference as Template; }
            internal set { m_stopTemplateHolder.ObjectReference = value; }
        }

        /// <summary>
        /// Gets a value to indicate whether this TransitionDrop is reviewed.
        /// </summary>
        public bool Reviewed
        {
            get
            {
                // An absent or empty fragment counts as not reviewed. Only the exact lowercase
                // string "true" on the root element counts as reviewed.
                if(null != XMLFragment && !string.IsNullOrEmpty(XMLFragment.Value))
                {
                    XmlDocument xmlDoc = new XmlDocument();
                    xmlDoc.LoadXml(XMLFragment.Value);
                    // FirstChild is taken as the root, so a fragment that begins with an XML
                    // declaration or comment yields null here and GetAttribute throws.
                    XmlElement ele = xmlDoc.FirstChild as XmlElement;
                    return ele.GetAttribute("reviewed") == "true";
                }
                return false;
            }
        }

        /// <summary>
        /// Gets the number of transition line in this TransitionDrop.
        /// </summary>
        public int LineCount
        {
            get
            {
                if(null != XMLFragment && !string.IsNullOrEmpty(XMLFragment.Value))
                {
                    XmlDocument xmlDoc = new XmlDocument();
                    xmlDoc.LoadXml(XMLFragment.Value);
                    // Counts TransitionLine elements at any depth. Lines dropped by Rebuild are
                    // detached from the document and are not counted.
                    return xmlDoc.GetElementsByTagName("TransitionLine").Count;
                }
                return 0;
            }
        }

        /// <summary>
        /// Gets the XMLFragment.
        /// </summary>
        public XMLFragment XMLFragment
        {
            get { return m_xmlFragmentHolder.ObjectReference as XMLFragment; }
        }

        /// <summary>
        /// Initializes the TransitionDrop
        /// </summary>
        public void Initialize()
        {
            // Does nothing once a non-empty fragment exists, so calling it again never resets
            // edited transition data.
            if(null == XMLFragment || string.IsNullOrEmpty(XMLFragment.Value))
            {
                XmlDocument xmlDoc = new XmlDocument();

                XmlElement transtionEle = xmlDoc.CreateElement("Transition");
                // Invariant culture keeps the decimal separator a period whatever the machine
                // locale is, so the XML parses the same everywhere.
                transtionEle.SetAttribute("interval", this.Interval.ToString(CultureInfo.InvariantCulture));

                XmlElement stationEle = xmlDoc.CreateElement("StartStation");
                transtionEle.AppendChild(stationEle);
                BaseCorridorRule.SetStationEle(stationEle, BaseHorizontal, StartStation);

                stationEle = xmlDoc.CreateElement("StopStation");
                transtionEle.AppendChild(stationEle);
                BaseCorridorRule.SetStationEle(stationEle, BaseHorizontal, StopStation);

                // A template that is missing or has an empty value is left out, and its child
                // element is simply absent from the seed XML.
                if (null != StartTemplate && !string.IsNullOrEmpty(StartTemplate.Value))
                {
                    XmlElement eleEle = xmlDoc.CreateElement("StartTemplate");
                    StartTemplate.SetXmlElement(eleEle);
                    transtionEle.AppendChild(eleEle);
                }

                if (null != StopTemplate && !string.IsNullOrEmpty(StopTemplate.Value))
                {
                    XmlElement eleEle = xmlDoc.CreateElement("StopTemplate");
                    StopTemplate.SetXmlElement(eleEle);
                    transtionEle.AppendChild(eleEle);
                }
                
                xmlDoc.AppendChild(transtionEle);

                // The seed XML goes through the RoadwayDesigner singleton, and only its returned
                // string is stored. This depends on RDManager.Instance being that concrete type.
                XmlFragmentHolder.ObjectReference = new XMLFragment(RDManager.Instance.InitializeTransition(xmlDoc.InnerXml));
            }
        }

        //
        // Summary:
        //     Rebuild this transition.
        internal void Rebuild()
        {
            // Throws if XMLFragment is null. Callers must run Initialize first.
            XmlDocument xmlDoc = new XmlDocument();
            xmlDoc.LoadXml(this.XMLFragment.Value);
            XmlNodeList transTemplateEles = xmlDoc.GetElementsByTagName("TransitionTemplate");
            // With no TransitionTemplate the loop is skipped, but the fragment is still
            // re-serialized and written back.
            if(null != transTemplateEles && transTemplateEles.Count > 0)
            {
                XmlElement transTemplateEle = transTemplateEles[0] as XmlElement;
                if(null != transTemplateEle)
                {
                    // oldLineIndex counts every TransitionLine in document order. newLineIndex
                    // counts only the lines that survive, so the template points named by index
                    // get compacted. Example: if lines 0, 1 and 2 exist and line 1 is dropped,
                    // point "2" becomes "1".
                    int newLineIndex = 0;
                    int oldLineIndex = 0;
                    foreach (XmlNode nodeLine in xmlDoc.GetElementsByTagName("TransitionLine").Cast<XmlNode>().ToList())
                    {
                        XmlElement lineEle = nodeLine as XmlElement;
                        if (lineEle != null)
                        {
                            RebuildLineElement(lineEle, transTemplateEle, oldLineIndex, ref newLineIndex);
                        }
                        // Increments even for non-element nodes and removed lines, so oldLineIndex
                        // stays matched to the original position.
                        oldLineIndex++;
                    }
                }
            }

            // Writes the whole document back, without the line elements detached by
            // RebuildLineElement.
            this.XMLFragment.SetValue(xmlDoc.OuterXml);
        }

        //
        // Summary:
        //     Rebuild the given transition line element.
        // Parameters:
        //     ele:
        //      The given transition line element.
        //
        //     transitionTemplate:
        //      The given transition template element.
        //
        //     oldLineIndex:
        //      old line index of the given transition line element.
        //
        //     newLineIndex:
        //      new line index which will give to transition line element.
        private void RebuildLineElement(XmlElement ele, XmlElement transitionTemplate, int oldLineIndex, ref int newLineIndex)
        {
            // A line survives only when both endpoints are named and still exist in their
            // templates. Otherwise its template point and its element are removed.
            bool remove = true;

            // Works on a string copy of the template element. Changes only reach the live document
            // when they are written back at the end.
            string oldXMlFragValue = transitionTemplate.OuterXml;

            string newXMlFragValue = oldXMlFragValue;

            string point1 = ele.GetAttribute("point1");
            string point2 = ele.GetAttribute("point2");
            // StartTemplate and StopTemplate are dereferenced without a null check, so both must
            // be set before Rebuild.
            if (!string.IsNullOrEmpty(point1) && !string.IsNullOrEmpty(point2) 
                && TemplateHelpers.ContainsPoint(StartTemplate.Value, point1) 
                && TemplateHelpers.ContainsPoint(StopTemplate.Value, point2))
            {
                remove = false;

                // The template's point for this line is named by the line's decimal index.
                // Renaming and styling happen only when such a point exists.
                if (TemplateHelpers.ContainsPoint(oldXMlFragValue, oldLineIndex.ToString()))
                {
                    if(oldLineIndex != newLineIndex)
                    {
                        // ToString here uses the current culture. For these non-negative ints the
                        // digits match what was written earlier.
                        newXMlFragValue = RenamePoint(oldXMlFragValue, oldLineIndex.ToString(), newLineIndex.ToString());
                    }

                    string bUsePntStyle1 = ele.GetAttribute("usePoint1Style");
                    // The point takes the start template's style only when usePoint1Style is
                    // exactly "true". Any other value, or none, uses the stop template's style.
                    if(!string.IsNullOrEmpty(bUsePntStyle1) && bUsePntStyle1 == "true")
                    {
                        string pntStyle = TemplateHelpers.GetPointStyle(StartTemplate.Value, point1);
                        newXMlFragValue = SetPointStyle(newXMlFragValue, newLineIndex.ToString(), pntStyle);
                    }
                    else
                    {
                        string pntStyle = TemplateHelpers.GetPointStyle(StopTemplate.Value, point2);
                        newXMlFragValue = SetPointStyle(newXMlFragValue, newLineIndex.ToString(), pntStyle);
                    }
                }

                // Advances only for surviving lines, which keeps the kept indices contiguous from
                // zero.
                ++newLineIndex;
            }
            if (remove)
            {
                newXMlFragValue = RemovePoint(newXMlFragValue, oldLineIndex.ToString());
                // The element is detached from the document. The enclosing foreach iterates a
                // copied list of the line nodes, so it is not disturbed.
                ele.ParentNode.RemoveChild(ele);
            }

            if (newXMlFragValue != oldXMlFragValue)
            {
                XMLFragment newXMLFrag = new XMLFragment(newXMlFragValue);
                // Copies the edited attributes and content back onto the original element.
                // Attributes present in the old copy but missing from the new one are kept,
                // because SetXmlElement only sets attributes and never removes them.
                newXMLFrag.SetXmlElement(transitionTemplate);
            }
        }

        //
        // Summary:
        //     replace in shown elements in the given document that their attribute value for attributeTag is the given oldValue with newValue. 
        // Parameters:
        //     doc:
        //      the given document.
        //
        //     elementTag:
        //      an element name
        //
        //     attributeTag:
        //      an attribute name.
        //
        //     oldValue:
        //      old value.
        //
        //     newValue:
        //      new value.
        private void ReplaceElementAttributeValue(XmlDocument doc, string elementTag, string attributeTag, string oldValue, string newValue)
        {
            XmlNodeList nodeList = doc.GetElementsByTagName(elementTag);
            foreach (XmlNode node in nodeList)
            {
                XmlElement ele = node as XmlElement;
                if (ele != null)
                {
                    string value = ele.GetAttribute(attributeTag);
                    // Empty attribute values never match, so an empty oldValue never replaces
                    // anything.
                    if(!string.IsNullOrEmpty(value) && oldValue == value)
                    {
                        ele.SetAttribute(attributeTag, newValue);
                    }
                }
            }
        }

        //
        // Summary:
        //     Rename the given point in the xml string.
        // Parameters:
        //     fragment:
        //      the xml string.
        //
        //     oldPointName:
        //      old point name;
        //
        //     newPointName:
        //      new point name.
        private string RenamePoint(string fragment, string oldPointName, string newPointName)
        {
            if(!string.IsNullOrEmpty(fragment))
            {
                XmlDocument xmlDoc = new XmlDocument();
                xmlDoc.LoadXml(fragment);

                // Every reference to the point is renamed together: the point itself, the vertex,
                // both constraint parents and both display-rule endpoints. Leaving one out would
                // break the reference.
                ReplaceElementAttributeValue(xmlDoc, "Point", "name", oldPointName, newPointName);
                ReplaceElementAttributeValue(xmlDoc, "Vertex", "name", oldPointName, newPointName);
                ReplaceElementAttributeValue(xmlDoc, "Constraint", "parent", oldPointName, newPointName);
                ReplaceElementAttributeValue(xmlDoc, "Constraint", "parent2", oldPointName, newPointName);
                ReplaceElementAttributeValue(xmlDoc, "DisplayRule", "point1", oldPointName, newPointName);
                ReplaceElementAttributeValue(xmlDoc, "DisplayRule", "point2", oldPointName, newPointName);

                return xmlDoc.OuterXml;
            }
            // An empty input gives an empty string rather than throwing on parse.
            return string.Empty;
        }

        //
        // Summary:
        //     remove shown elements in the given document that their attribute value for attributeTag is the given value. 
        // Parameters:
        //     doc:
        //      the given document.
        //
        //     elementTag:
        //      an element name
        //
        //     attributeTag:
        //      an attribute name.
        //
        //     value:
        //      a value.
        private void RemoveElementWithAttributeValue(XmlDocument doc, string elementTag, string attributeTag, string value)
        {
            XmlNodeList nodeList = doc.GetElementsByTagName(elementTag);
            foreach(XmlNode node in nodeList)
            {
                XmlElement ele = node as XmlElement;
                if(ele != null)
                {
                    string v = ele.GetAttribute(attributeTag);
                    if(!string.IsNullOrEmpty(v) && value == v)
                    {
                        // Empties matching elements in place instead of detaching them, so
                        // iterating the live node list stays valid.
                        ele.RemoveAll();
                    }
                }
            }
        }

        //
        // Summary:
        //     Remove the given point in the xml string.
        // Parameters:
        //     fragment:
        //      the xml string.
        //
        //     pointName:
        //      the given point name. 
        private string RemovePoint(string fragment, string pointName)
        {
            if(!string.IsNullOrEmpty(fragment))
            {
                XmlDocument xmlDoc = new XmlDocument();
                xmlDoc.LoadXml(fragment);

                // Removes the point and every constraint, vertex or display rule that refers to it
                // by name.
                RemoveElementWithAttributeValue(xmlDoc, "Point", "name", pointName);
                RemoveElementWithAttributeValue(xmlDoc, "Vertex", "name", pointName);
                RemoveElementWithAttributeValue(xmlDoc, "Constraint", "parent", pointName);
                RemoveElementWithAttributeValue(xmlDoc, "Constraint", "parent2", pointName);
                RemoveElementWithAttributeValue(xmlDoc, "DisplayRule", "point1", pointName);
                RemoveElementWithAttributeValue(xmlDoc, "DisplayRule", "point2", pointName);

                return xmlDoc.OuterXml;
            }
            return string.Empty;
        }

        //
        // Summary:
        //     Set the given point style to the given point in the xml string.
        // Parameters:
        //     fragment:
        //      the xml string.
        //
        //     pointName:
        //      the given point name. 
        //
        //     pointStyle:
        //      the style of this point.
        private string SetPointStyle(string fragment, string pointName, string pointStyle)
        {
            if(!string.IsNullOrEmpty(fragment))
            {
                XmlDocument xmlDoc = new XmlDocument();
                xmlDoc.LoadXml(fragment);

                XmlNodeList nodeList = xmlDoc.GetElementsByTagName("Point");
                foreach (XmlNode node in nodeList)
                {
                    XmlElement ele = node as XmlElement;
                    if (ele != null)
                    {
                        string name = ele.GetAttribute("name");
                        if (!string.IsNullOrEmpty(name) && pointName == name)
                        {
                            // Only Point elements get the style. Vertices and rules with the same
                            // name are left unchanged.
                            ele.SetAttribute("style", pointStyle);
                        }
                    }
                }

                return xmlDoc.OuterXml;
            }
            return string.Empty;
        }

        //
        // Returns the XML of this transition.
        //
        // Returns:
        //     The XMLDocument
        public string GetXml()
        {
            // In theory, irdDocument should be specific from this TransitionDrop document. 
            // in this case, we generate a transition document in the document itself.
            XmlDocument irdDocument = new XmlDocument();
            // The same document serves as both the owner and the parent, so the Transition element
            // becomes the document root.
            GetXml(irdDocument, irdDocument);
            return irdDocument.OuterXml;
        }

        //
        // Summary:
        //     Returns the IRD XML representation of Transition for the parent element.
        internal override void GetXml(XmlDocument irdDocument, XmlNode parentNode)
        {
            // Writes nothing when the fragment is missing or empty, so the parent node is left
            // unchanged.
            if(null != XMLFragment && !string.IsNullOrEmpty(XMLFragment.Value))
            {
                // Create this element
                XmlElement thisElement = irdDocument.CreateElement("Transition");
                // The stored fragment supplies the content first. The interval, description,
                // stations and templates below then override its copies with the live model
                // values.
                XMLFragment.SetXmlElement(thisElement);

                thisElement.SetAttribute("interval", this.Interval.ToString(CultureInfo.InvariantCulture));
                // Description is written unconditionally. If it is null, the attribute comes out
                // empty.
                thisElement.SetAttribute("description", this.Description);

                XmlNodeList stationNodeList = thisElement.GetElementsByTagName("StartStation");
                // Stations are refreshed only if the fragment already has those elements. They are
                // never added here.
                if (stationNodeList.Count > 0)
                {
                    BaseCorridorRule.SetStationEle(stationNodeList[0] as XmlElement, this.BaseHorizontal, this.StartStation);
                }

                stationNodeList = thisElement.GetElementsByTagName("StopStation");
                if (stationNodeList.Count > 0)
                {
                    BaseCorridorRule.SetStationEle(stationNodeList[0] as XmlElement, this.BaseHorizontal, this.StopStation);
                }

                // Both templates must be non-null here. Each one replaces only an existing child
                // of the same name.
                StartTemplate.ReplaceXmlElement(irdDocument, thisElement, "StartTemplate");
                StopTemplate.ReplaceXmlElement(irdDocument, thisElement, "StopTemplate");

                parentNode.AppendChild(thisElement);
            }
        }

        /// <summary>
        /// Gets or sets an IObjectHolder for the StartTemplate of this transition.
        /// </summary>
        internal IObjectHolder StartTemplateHolder
        {
            get
            {  return this.m_startTemplateHolder; }
            set
            { this.m_startTemplateHolder = value; }
        }

        /// <summary>
        /// Gets or sets an IObjectHolder for the StopTemplate of this transition.
        /// </summary>
        internal IObjectHolder StopTemplateHolder
        {
            get
            {
                return this.m_stopTemplateHolder;
            }
            set
            {
                this.m_stopTemplateHolder = value;
            }
        }

        /// <summary>
        /// Gets or sets an IObjectHolder for the XmlFragment of this transition.
        /// </summary>
        internal IObjectHolder XmlFragmentHolder
        {
            get
            {
                return this.m_xmlFragmentHolder;
            }
            set
            {
                this.m_xmlFragmentHolder = value;
            }
        }
    }
}
