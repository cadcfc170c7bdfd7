/*
 * Holds an untyped list of corridors and turns their rules into Roadway Designer XML text. Add
 * builds a Corridor and appends it to the list. Corridors reads the list back, casting each item.
 * GetXml writes every corridor's rule under a bare RoadwayDesigner root. GetXmlDocument does the
 * same under an InRoads root with an XML declaration. In both, each corridor writes its own XML
 * through CorridorRule when the rule's exact type is CorridorRule, and through ApplyTemplateRule
 * otherwise.
 */
using System;
using System.Xml;
using System.Collections;
using System.Collections.Generic;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry;

using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.CadSystem.Interfaces;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner
{
    /// <summary>
    /// <para>
    /// CorridorSet class stores information about different Corridors.
    /// </para>
    /// </summary>
    public class CorridorSet : Bentley.RalmeNo.Model.Entity
    {
        /// <summary/>
        protected CorridorSet()
        {
        }

        internal static CorridorSet Create() { return new CorridorSet(); }

        /// <summary>
        /// Add the corridor to the CorridorSet.
        /// </summary>
        internal Corridor Add(GeometricSpace geomSpace, LinearEntity baseReference, 
            Corridor.CorridorType corridorType, Corridor.CorridorSubType corSubType = Corridor.CorridorSubType.Corridor)
        {
            // The corridor gets the given space, base reference, type and subtype. It is returned
            // so the caller can configure it further.
            Corridor cor = new Corridor(geomSpace, baseReference, corridorType, corSubType);
            m_corridorListHolder.Add(cor);
            return cor;
        }

        /// <summary>
        /// ID of the Cross Section to which this Corridor belongs.
        /// </summary>
        public string CrossSectionEntities
        {
            get { return m_crossSectionEntities; }
            set { m_crossSectionEntities = value; }
        }

        /// <summary/>
        public String GetXml(IObjectTracker objectSpace)
        {
            XmlDocument irdDocument = new XmlDocument();

            XmlElement rdRootEle = irdDocument.CreateElement("RoadwayDesigner");
            irdDocument.AppendChild(rdRootEle);

            foreach (Corridor cor in Corridors)
            {
                // Corridors without a base rule are skipped. An empty set or rule-less corridors
                // therefore produce just an empty RoadwayDesigner element.
                if (cor.BaseRule != null)
                {
                    // This is an exact type comparison, so a subclass of CorridorRule falls into
                    // the ApplyTemplateRule branch.
                    if (cor.BaseRule.GetType() == typeof(CorridorRule))
                    {
                        cor.CorridorRule.GetXml(objectSpace, irdDocument, rdRootEle);
                    }
                    else
                    {
                        cor.ApplyTemplateRule.GetXml(objectSpace, irdDocument, rdRootEle);
                    }
                }
            }
            
            return irdDocument.OuterXml;
        }

        /// <summary/>
        public String GetXmlDocument(IObjectTracker objectSpace)
        {
            XmlDocument irdDocument = new XmlDocument();

            // The declaration names iso-8859-1 and standalone yes. It is appended before the root
            // element because it has to be the document's first node.
            XmlDeclaration xmldecl = irdDocument.CreateXmlDeclaration("1.0", "iso-8859-1", "yes");
            XmlElement rootEle = irdDocument.CreateElement("InRoads");

            XmlElement rdRootEle = irdDocument.CreateElement("RoadwayDesigner");
            irdDocument.AppendChild(xmldecl);
            irdDocument.AppendChild(rootEle);

            rootEle.AppendChild(rdRootEle);

            foreach (Corridor cor in Corridors)
            {
                // Unlike GetXml, this loop tests CorridorRule directly without a null check, so
                // every corridor here needs a non-null CorridorRule.
                if (cor.CorridorRule.GetType() == typeof(CorridorRule))
                {
                    cor.CorridorRule.GetXml(objectSpace, irdDocument, rdRootEle);
                }
                else
                {
                    cor.ApplyTemplateRule.GetXml(objectSpace, irdDocument, rdRootEle);
                }
            }
            return irdDocument.OuterXml;
        }


        /// <summary/>
        public IEnumerable<Corridor> Corridors
        {
            get
            {
                // The as-cast yields null for any item in the list that is not a Corridor.
                foreach (Object obj in this.m_corridorListHolder) yield return obj as Corridor;
            }
        }

        /// <summary>
        /// The internal setter swaps the whole backing list, and Corridors then enumerates the new
        /// list.
        /// </summary>
        internal IList CorridorListHolder
        {
            get { return m_corridorListHolder; }
            set { m_corridorListHolder = value; }
        }

        #region Private Area

        private IList m_corridorListHolder = new System.Collections.ArrayList();
        /// <summary>
        /// Starts as an empty string, not null.
        /// </summary>
        private string m_crossSectionEntities = "";
        #endregion


    }
}
