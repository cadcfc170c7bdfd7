/*
 * Wraps one template's XML string, held in the inherited Value, and answers questions about it by
 * reading attributes of its root, Point and Component elements. The constructors pass the incoming
 * XML through RDManager.Instance.UpgradeTemplate, then work out the library path and the
 * template's path within that library. Nothing is cached: each query parses Value into a new
 * XmlDocument, and the iterator properties parse only when enumerated, again on each enumeration.
 * The state shared across members is Value, the library path and the template path; because ID
 * reads Value and the path lookup reads LibraryPath, both must be set before Path is resolved.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Bentley.Civil.RoadwayDesigner;
using System.Xml;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner
{
    /// <summary>
    ///////////////////////////////////////////////////////////////////////////////////////////////
    /// <para>Provides a wrapper around RoadwayDesigner.Template class</para>
    ///////////////////////////////////////////////////////////////////////////////////////////////
    /// </summary>
    public class Template : XMLFragment
    {
        /// <summary>
        /// Library that Path is looked up in; set by the constructors or the LibraryPath setter,
        /// and read when SetValue resolves a new Path.
        /// </summary>
        private string m_templateLibrary;
        /// <summary>
        /// Template's path in the library, or the root element's name attribute when the library
        /// lookup returns nothing.
        /// </summary>
        private string m_templatePath;

        /// <summary>
        /// Leaves Value and both paths unset, so the path fields stay null until assigned; Create
        /// exposes this to the assembly.
        /// </summary>
        protected Template()
        {
        }

        internal static Template Create()
        {
            return new Template();
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="templateXMLFragment"></param>
        /// <param name="isImperialUnits"></param>
        public Template(string templateXMLFragment, bool isImperialUnits) : this(templateXMLFragment, isImperialUnits, false) { }
        
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="templateXMLFragment"></param>
        /// <param name="isImperialUnits"></param>
        /// <param name="bTemplateIsOHLStructure"></param>
        public Template(string templateXMLFragment, bool isImperialUnits, bool bTemplateIsOHLStructure)
        {
            // The third argument is false here, while the copy constructor passes its
            // bUseDisplayPoints in the same position. Value is assigned first because ID, read at
            // the path lookup below, parses it.
            Value = Civil.RoadwayDesigner.RDManager.Instance.UpgradeTemplate(templateXMLFragment, isImperialUnits, false, bTemplateIsOHLStructure);
            // The library must be chosen before the lookup below, since LibraryPath just returns
            // this field.
            if (bTemplateIsOHLStructure)
                m_templateLibrary = TemplateHelpers.GetDefaultOHLStructureLibraryPath();
            else
                m_templateLibrary = TemplateHelpers.GetDefaultTemplateLibraryPath();
            // ID is the root's oid attribute, or an empty string when Value is empty.
            m_templatePath = TemplateHelpers.GetTemplatePathFromID(LibraryPath, ID, bTemplateIsOHLStructure);
            //For Bridge Designer the last library is not yet set
            if (String.IsNullOrEmpty(m_templatePath) && !String.IsNullOrEmpty(Value))
            {
                //try to read the path from the value
                XmlDocument valueXmlDoc = new XmlDocument();
                // Expects the template element to be the document's first child; an XML
                // declaration or comment ahead of it makes the cast below give null.
                valueXmlDoc.LoadXml(Value);
                XmlElement templateElement = valueXmlDoc.FirstChild as XmlElement;
                // GetAttribute gives an empty string when name is absent, so Path can still end up
                // empty.
                m_templatePath = templateElement.GetAttribute("name");
            }
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="existingTemplate"></param>
        /// <param name="bUseDisplayPoints"></param>
        public Template(Template existingTemplate, bool bUseDisplayPoints) : this(existingTemplate, bUseDisplayPoints, false) { }
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="existingTemplate"></param>
        /// <param name="bUseDisplayPoints"></param>
        /// <param name="bTemplateIsOHLStructure"></param>
        public Template(Template existingTemplate, bool bUseDisplayPoints, bool bTemplateIsOHLStructure)
        {
            // The upgrade runs on the source template's XML with the unit flag set to false.
            Value = Civil.RoadwayDesigner.RDManager.Instance.UpgradeTemplate(existingTemplate.Value, false, bUseDisplayPoints, bTemplateIsOHLStructure);
            //It is not supported to export templates outside of the current Template library so the LibraryPath is the same as the existing template
            m_templateLibrary = existingTemplate.LibraryPath;
            // Both paths are copied as they stand; no lookup by ID is made here.
            m_templatePath = existingTemplate.Path;
        }

        // Gets the template ID
        public string ID
        {
            // Parses Value on every read, so repeated use in a loop costs one parse per access.
            get
            {
                if (!String.IsNullOrEmpty(Value))
                {
                    XmlDocument _value = new XmlDocument();
                    _value.LoadXml(Value);
                    XmlElement templateElement = _value.FirstChild as XmlElement;
                    // Returns an empty string, not null, when the root has no oid.
                    return templateElement.GetAttribute("oid");
                }
                return "";
            }
        }

        /// <summary>
        /// Returns the path of this template in the template library or an empty string if it is not a library template.
        /// </summary>
        public string Path
        {
            get
            {
                return m_templatePath;
            }
            // Used by SetValue so callers outside the assembly cannot change the path directly.
            internal set
            {
                m_templatePath = value;
            }
        }

        /// <summary>
        /// After the base stores the fragment, the path is looked up again from the new ID, always
        /// with the OHL flag false whatever the template was built with. Path is replaced only when
        /// the lookup finds something, so a failed lookup keeps the previous path.
        /// </summary>
        public override void SetValue(string xmlFragment)
        {
            base.SetValue(xmlFragment);
            string newPath = TemplateHelpers.GetTemplatePathFromID(LibraryPath, ID, false);
            if (!String.IsNullOrEmpty(newPath))
                Path = newPath;
        }

        /// <summary>
        /// Gets the number of backbone points in the template.
        /// </summary>
        public int NumberOfBackbonePoints
        {
            // Counts Point elements at any depth whose isPartOfBackbone is exactly "true"; the
            // comparison is case-sensitive, so "True" is not counted. Three points with two marked
            // "true" gives 2; an empty Value gives 0.
            get
            {
                int count = 0;
                if (!String.IsNullOrEmpty(Value))
                {
                    XmlDocument templateXmlDoc = new XmlDocument();
                    templateXmlDoc.LoadXml(Value);
                    foreach (XmlNode node in templateXmlDoc.GetElementsByTagName("Point"))
                    {
                        XmlElement pointElement = node as XmlElement;
                        if(pointElement != null)
                        {
                            if (pointElement.GetAttribute("isPartOfBackbone") == "true")
                                count++;
                        }
                    }
                }
                return count;
            }
        }

        /// <summary>
        /// Returns the names of the points that flag superelevation
        /// </summary>
        internal IEnumerable<string> SuperelevationPoints
        {
            // Deferred: the XML is parsed when enumeration starts. A point qualifies when it has a
            // non-empty name and a superelevationFlag that converts to a non-zero integer: "1" or
            // "-1" yields the name, "0" or a missing attribute skips it.
            get
            {
                if (!String.IsNullOrEmpty(Value))
                {
                    XmlDocument templateXmlDoc = new XmlDocument();
                    templateXmlDoc.LoadXml(Value);
                    System.Xml.XmlNodeList pointNodes = templateXmlDoc.GetElementsByTagName("Point");
                    foreach (XmlNode node in pointNodes)
                    {
                        XmlElement pointElement = node as XmlElement;
                        if (pointElement != null)
                        {
                            string pointName = pointElement.GetAttribute("name");
                            if (!String.IsNullOrEmpty(pointName))
                            {
                                // Convert.ToInt32 requires the attribute to hold integer text.
                                if (pointElement.Attributes["superelevationFlag"] != null && Convert.ToInt32(pointElement.Attributes["superelevationFlag"].Value) != 0)
                                {
                                    yield return pointName;
                                }
                            }
                        }
                    }
                }
            }
        }

       /// <summary>
       /// Returns the names of the points that have linear features attached
       /// </summary>
        internal IEnumerable<string> LinearFeatures
        {
            // Yields the name of every Point element with a non-empty name; no other attribute is
            // examined.
            get
            {
                if (!String.IsNullOrEmpty(Value))
                {
                    XmlDocument templateXmlDoc = new XmlDocument();
                    templateXmlDoc.LoadXml(Value);
                    System.Xml.XmlNodeList pointNodes = templateXmlDoc.GetElementsByTagName("Point");
                    foreach (XmlNode node in pointNodes)
                    {
                        XmlElement pointElement = node as XmlElement;
                        if (pointElement != null)
                        {
                            string pointName = pointElement.GetAttribute("name");
                            if (!String.IsNullOrEmpty(pointName))
                            {
                                yield return pointName;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// returns the Style/definition of the linear feature at the point 
        /// </summary>
        public IEnumerable<string> LinearFeatureDefinitions
        {
            // Yields each non-empty style in document order, duplicates kept and not paired with
            // names, so positions line up with LinearFeatures only when every named point has a
            // style.
            get
            {
                if (!String.IsNullOrEmpty(Value))
                {
                    XmlDocument templateXmlDoc = new XmlDocument();
                    templateXmlDoc.LoadXml(Value);
                    System.Xml.XmlNodeList pointNodes = templateXmlDoc.GetElementsByTagName("Point");
                    foreach (XmlNode node in pointNodes)
                    {
                        XmlElement pointElement = node as XmlElement; 
                        if (pointElement != null)
                        {
                            string style = pointElement.GetAttribute("style");
                            if (!String.IsNullOrEmpty(style))
                            {
                                yield return style;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Offset is read from a point's x attribute and Elevation from its y attribute.
        /// </summary>
        public struct TemplatePoint
        {
            public double Offset;
            public double Elevation;
            public string Name;
        }

        /// <summary>
        /// Returns the points that make up the template component
        /// </summary>
        /// <param name="componentName"></param>
        /// <returns></returns>
        public ICollection<TemplatePoint> GetPointVertices(string componentName)
        {
            // Stays empty when Value or componentName is empty, no component matches, or the
            // matching component has no vertices.
            ICollection<TemplatePoint> pointVerts = new List<TemplatePoint>();
            if (!String.IsNullOrEmpty(Value) && !String.IsNullOrEmpty(componentName))
            {
                XmlDocument templateXmlDoc = new XmlDocument();
                templateXmlDoc.LoadXml(Value);
                var components = templateXmlDoc.GetElementsByTagName("Component");
                //Build a unique set of point names
                var componentPointNames = new HashSet<string>(); // 'hashing' them unqiue
                foreach (XmlNode node in components)
                {
                    XmlElement compElement = node as XmlElement;
                    // The name match is case-sensitive; a component with no name attribute
                    // compares as an empty string.
                    if (compElement != null && compElement.GetAttribute("name").Equals(componentName))
                    {
                        foreach (var vert in node.ChildNodes)
                        {
                            XmlElement vertElement = vert as XmlElement;
                            // Direct children only, and the element name is compared
                            // case-insensitively, so Vertex and VERTEX both count.
                            if (vertElement != null && vertElement.Name.ToLower().Equals("vertex"))
                            {
                                string pointName = vertElement.GetAttribute("name");
                                if (!componentPointNames.Contains(pointName))
                                    componentPointNames.Add(pointName);
                            }
                        }
                        // Only the first component with this name is read; later ones with the
                        // same name are ignored.
                        break; //Name should be unique
                    }
                }
                //build the template points
                if (componentPointNames.Count > 0)
                {
                    // Output follows the order of Point elements in the document, not vertex
                    // order: vertices B, A with points A, B gives A then B. A name carried by two
                    // Point elements gives two entries.
                    var templatePoints = templateXmlDoc.GetElementsByTagName("Point");
                    foreach (XmlNode node in templatePoints)
                    {
                        XmlElement pointElement = node as XmlElement;
                        if (pointElement != null)
                        {
                            string pointName = pointElement.GetAttribute("name");
                            if (componentPointNames.Contains(pointName))
                            {
                                TemplatePoint temptlatePoint = new TemplatePoint();
                                temptlatePoint.Name = pointElement.GetAttribute("name");
                                // These parse with the invariant culture. A missing or unparseable x
                                // or y leaves 0.
                                double.TryParse(pointElement.GetAttribute("x"), NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.InvariantCulture, out temptlatePoint.Offset);
                                double.TryParse(pointElement.GetAttribute("y"), NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.InvariantCulture, out temptlatePoint.Elevation);
                                pointVerts.Add(temptlatePoint);
                            }
                        }
                    }
                }
            }
            return pointVerts;
        }

        /// <summary>
        /// Returns the material(s) of the components
        /// </summary>
        public IEnumerable<string> SurfaceFeatureDefinitions
        {
            // Yields the material of each Component element that has one, in document order,
            // duplicates kept.
            get
            {
                if (!String.IsNullOrEmpty(Value))
                {
                    XmlDocument templateXmlDoc = new XmlDocument();
                    templateXmlDoc.LoadXml(Value);
                    System.Xml.XmlNodeList pointNodes = templateXmlDoc.GetElementsByTagName("Component");
                    foreach (XmlNode node in pointNodes)
                    {
                        XmlElement pointElement = node as XmlElement;
                        if (pointElement != null)
                        {
                            string surfaceFeature = pointElement.GetAttribute("material");
                            if (!String.IsNullOrEmpty(surfaceFeature))
                            {
                                yield return surfaceFeature;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Setting this does not recompute Path; the new library is only used on the next SetValue.
        /// </summary>
        public string LibraryPath
        {
            get
            {
                return m_templateLibrary;
            }
            set
            {
                m_templateLibrary = value;
            }
        }

        /// <summary>
        /// Gets the last revised date of this template.
        /// </summary>
        public string LastRevised
        {
            // Returns the root's lastRevisedDate text unparsed, or an empty string when Value is
            // empty or the attribute is absent.
            get
            {
                if (!String.IsNullOrEmpty(Value))
                {
                    XmlDocument templateXml = new XmlDocument();
                    templateXml.LoadXml(Value);
                    XmlElement templateElement = templateXml.FirstChild as XmlElement;
                    return templateElement.GetAttribute("lastRevisedDate");
                }
                return "";
            }
        }

		/// <summary>
		/// Unlike the properties there is no empty check here, so Value must hold well-formed XML.
		/// Returns 0.0 when no point has this name.
		/// </summary>
		public double GetPointOffset(string pointName)
		{
			double offset = 0.0;
			XmlDocument templateXml = new XmlDocument();
			templateXml.LoadXml(Value);
			XmlElement templateElement = (templateXml.FirstChild as XmlElement);
			// Searches descendants of the root element at any depth.
			XmlNodeList pointNodes = templateElement.GetElementsByTagName("Point");
			if (pointNodes.Count > 0)
			{
				foreach (XmlNode pointNode in pointNodes)
				{
					XmlElement pointElement = pointNode as XmlElement;
					// NumberStyles.Number has no exponent flag, so "1E3" fails to parse; a failed
					// TryParse sets offset to 0, which also clears a value taken from an earlier
					// match.
					if (pointElement.GetAttribute("name") == pointName)
					{
						// Like GetPointVertices, this parses with the invariant culture and
						// allows a thousands separator, so "1,234.5" gives 1234.5. A later point
						// with the same name overwrites an earlier one.
						Double.TryParse(pointElement.GetAttribute("x"), NumberStyles.Number, CultureInfo.InvariantCulture, out offset);
					}
				}
			}
			return offset;
		}

        /// <summary>
        /// An empty featureName yields nothing without parsing; otherwise Value must hold XML. A
        /// point is yielded when its featureName equals the argument and differs from its own name:
        /// point EOP_L with featureName EOP is yielded for EOP, while point EOP with featureName
        /// EOP is not.
        /// </summary>
        internal IEnumerable<string> PointNamesFromFeatureName(string featureName)
        {
            if (!String.IsNullOrEmpty(featureName))
            {
                XmlDocument templateXmlDoc = new XmlDocument();
                templateXmlDoc.LoadXml(Value);
                System.Xml.XmlNodeList pointNodes = templateXmlDoc.GetElementsByTagName("Point");
                foreach (XmlNode node in pointNodes)
                {
                    XmlElement pointElement = node as XmlElement;
                    if (pointElement != null)
                    {
                        string pointName = pointElement.GetAttribute("name");
                        string pointFeatureName = pointElement.GetAttribute("featureName");
                        if (!String.IsNullOrEmpty(pointName) && !String.IsNullOrEmpty(pointFeatureName) && pointName != pointFeatureName)
                        {
                            if (pointFeatureName == featureName)
                                yield return pointName;
                        }
                    }
                }
            }
        }
    }
}
