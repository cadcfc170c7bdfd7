using System.Xml;
using System.Windows.Forms;
using Peltelin.Helpers;

namespace Peltelin.XS.Methods {
    /// <summary>
    /// Holds the document's 'LandXML' node; the static builders below take their parent node as an
    /// argument instead.
    /// </summary>
    public class LandXMLWrapper {        
        public XmlNode LandXMLNode;

        /// <summary>
        /// Leaves LandXMLNode null until it is assigned.
        /// </summary>
        public LandXMLWrapper() { }
    /// <summary>
        /// Init the landXMLWrapper object with a reference to the 'LandXML' node of referenced LandXML file 
    /// </summary>
        /// <param name='landXML_node'></param>
        public LandXMLWrapper(XmlNode landXML_node) {
            LandXMLNode = landXML_node;
        }

    /// <summary>
        /// Get 'point_list' from the referenced 'XPath'
        /// </summary>
    /// <param name='parentNode'></param>
    /// <param name='xPath'></param>
        public static string GetCrossSectSurfPts(XmlNode parentNode, string xPath) {
            return XmlHelper.GetInnerText(parentNode, xPath);
        }

    /// <summary>
        /// Set the 'point_list' to the referenced 'XPath'
        /// </summary>
    /// <param name='parentNode'></param>
    /// <param name='xPath'></param>
    /// <param name='point_list'></param>
        public static void SetCrossSectSurfPts(XmlNode parentNode, string xPath, string point_list) {
            XmlHelper.SetInnerText(parentNode, xPath, point_list);
        }
                      
    /// <summary>
        /// Create a 'CrossSectSurf' node with the given 'surface', 'desc' and 'state'. 
        /// Append the node to the given 'xmlParent' node. Return the node that is created.
    /// </summary>
    /// <param name='xmlParent'></param>
    /// <param name='surface'></param>
    /// <param name='desc'></param>
    /// <param name='state'></param>
        public static XmlNode CreateCrossSectSurf(XmlNode xmlParent, string surface, string desc, string state) {
            XmlNode newSurfNode = XmlHelper.CreateChildNode(xmlParent, "CrossSectSurf");
            XmlHelper.AppendAttribute(newSurfNode, "name", surface);
            XmlHelper.AppendAttribute(newSurfNode, "desc", desc);
            XmlHelper.AppendAttribute(newSurfNode, "state", state);

            return newSurfNode;
        }

    /// <summary>
        /// Create a 'PntList2D' node and append it to the 'xmlParent' node.
        /// Return the node that was created.
    /// </summary>
    /// <param name='xmlParent'></param>
        public static XmlNode CreateCrossSectSurfPntList(XmlNode xmlParent) {
            XmlNode newPntListNode = XmlHelper.CreateChildNode(xmlParent, "PntList2D");

            return newPntListNode;
        }

    /// <summary>
        /// Create a 'Feature' node with a 'code' of "XSFDOT". Create a 'Property' node with
        /// the standard 'labels' for PELTELIN cross sections and with a 'value' of Empty.  
        /// Append the 'Feature' node to the given 'xmlParent' node. Return the node that is created.
    /// </summary>
    /// <param name='xmlParent'></param>
        public static XmlNode CreateCrossSectSurfFeatures(XmlNode xmlParent) {
            // Only the first column is read; the second is never used, and every Property gets an
            // empty 'value'.
            string[,] labels = {{"ref_elevation", ""}, 
                                {"ref_elevation_value", ""}, 
                                {"ref_offset", ""}, 
                                {"ref_offset_value", ""}, 
                                {"ratio", ""}
            										 };

            XmlNode newFeatureNode = XmlHelper.CreateChildNode(xmlParent, "Feature");
            XmlHelper.AppendAttribute(newFeatureNode, "code", "XSFDOT");

            // The bound must match the row count of 'labels'; adding a label without raising it
            // drops the new row.
            for(int i=0; i<5; i++) 
            {
                XmlNode newPropNode = XmlHelper.CreateChildNode(newFeatureNode, "Property");
                XmlHelper.AppendAttribute(newPropNode, "label", labels[i, 0]);
                XmlHelper.AppendAttribute(newPropNode, "value", "");
            }

            return newFeatureNode;
        }
    
    /// <summary>
        /// Create a 'CrossSect' node with the given 'station'. If a 'CrossSects' node
        /// does not already exist, create one. 
    /// </summary>
    /// <param name='xmlParent'></param>
    /// <param name='station'></param>
    /// <param name='region'></param>
        public static XmlNode CreateCrossSect(XmlNode xmlParent, string station, string region) {
            // Reuses the first 'CrossSects' child directly under xmlParent, so repeated calls
            // gather every 'CrossSect' under one container.
            XmlNode crossSectsNode = xmlParent.SelectSingleNode("./CrossSects");

            if (crossSectsNode == null) {
                crossSectsNode = XmlHelper.CreateChildNode(xmlParent, "CrossSects");
            }

            // Each call adds a new 'CrossSect', even if one with the same station already exists.
            XmlNode newCrossSectNode = XmlHelper.CreateChildNode(crossSectsNode, "CrossSect");
            XmlHelper.AppendAttribute(newCrossSectNode, "sta", station);

            return newCrossSectNode;
        }

    /// <summary>
    /// Create a 'StaEquation' node using the given stations. 
    /// Append the 'staAhead', 'staBack' if len>0, and finally the staInternal. 
    /// Append the 'desc'. Return the node that is created.
    /// </summary>
    /// <param name='parent_node'></param>
    /// <param name='region'></param>
    /// <param name='staAhead'></param>
    /// <param name='staBack'></param>
    /// <param name='staInternal'></param>
        public static XmlNode CreateStationEquation(XmlNode parent_node, string region, 
            string staAhead, string staBack, string staInternal) { 
            XmlNode staEqNode = XmlHelper.CreateChildNode(parent_node, "StaEquation", true);
            XmlHelper.AppendAttribute(staEqNode, "staAhead", staAhead);
            // staBack must not be null; an empty string omits the attribute rather than writing an
            // empty one.
            if (staBack.Length > 0) 
                XmlHelper.AppendAttribute(staEqNode, "staBack", staBack);
            XmlHelper.AppendAttribute(staEqNode, "staInternal", staInternal);
            // The region text is written as 'desc', not as its own attribute.
            XmlHelper.AppendAttribute(staEqNode, "desc", region);
            return staEqNode;
        }
    }
}
