/*
 * Resolves a tag name back to geometry. It reads an XML tag tree produced by GeometryTagWriter and
 * walks a LinearComplex along the geometryIndex path of each matching Tag. The XML is parsed once
 * in the constructor and shared by every call. Matches are collected in document order. When one
 * match directly follows another, it reuses the sub-geometry array found for the previous match
 * instead of walking down from the top again.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.TMGraphicalFiltersModel;
using Bentley.GeometryNET;
using Bentley.DgnPlatformNET;
using System.Xml.Serialization;
using Bentley.RalmeNo.LinearGeometry;
using System.Collections;

namespace Bentley.RalmeNo.GeometryModel
    {
    public class GeometryTagReader : IGeometryTagReader
        {
        XmlDocument m_xmlDocument;

        internal GeometryTagReader (string tagString)
            {
            m_xmlDocument = new XmlDocument ();
            // LoadXml throws on malformed input, so a bad tag string fails here rather than during
            // a lookup.
            m_xmlDocument.LoadXml (tagString);
            }

        public LinearElement GetGeometryByTag (LinearElement parentElement, string geometryTag)
            {
            // A plain element has no sub-geometries to tag, so it is returned as is, whatever tag
            // is asked for.
            if (!(parentElement is LinearComplex))
                {
                return parentElement;
                }

            // Because the XPath begins with //, it searches the whole document and not just the
            // first child, so Tag elements at any nesting depth are candidates.
            XmlNodeList allTags = m_xmlDocument.DocumentElement.FirstChild.SelectNodes ("//Tag");
            List<XmlNode> tags = new List<XmlNode> ();
            foreach (XmlNode candidate in allTags)
                {
                XmlNode tagAttribute = candidate.Attributes.GetNamedItem ("geometryTag");
                if (tagAttribute != null && tagAttribute.Value == geometryTag)
                    {
                    tags.Add (candidate);
                    }
                }

            List<LinearElement> linearElements = new List<LinearElement> ();
            XmlNode lastMatchingTag = null;
            LinearElement [] lastSubGeometries = null;
            foreach (XmlNode tag in tags)
                {
                // A tag that directly follows the previous match in its Tags list has the same
                // parent geometry, so the cached array from that match can be indexed directly.
                if (lastMatchingTag == null || tag != lastMatchingTag.NextSibling)
                    {
                    ArrayList subGeometryIndexes = new ArrayList ();
                    subGeometryIndexes.Add (tag.Attributes.GetNamedItem ("geometryIndex").Value);
                    XmlNode parentTag;
                    // Walks up to the root, inserting each ancestor Tag's index at the front; for
                    // a Tag with index 2 inside a Tag with index 0, the path becomes [0, 2].
                    for (XmlNode currentNode = tag; (parentTag = currentNode.ParentNode) != null; currentNode = parentTag)
                        {
                        if (parentTag.Name == "Tag")
                            {
                            string parentIndex = parentTag.Attributes.GetNamedItem ("geometryIndex").Value;
                            subGeometryIndexes.Insert (0, parentIndex);
                            }
                        }
                    var complexElement = parentElement as LinearComplex;
                    // Descends one level per path entry: with [0, 2], sub-geometry 0 of the parent
                    // is taken, and its sub-geometry 2 is the result.
                    for (int i = 0; i < subGeometryIndexes.Count; i++)
                        { // We are going to check the geometry index for this specific tag
                        int subGeometryIndex = Convert.ToInt32 (subGeometryIndexes [i]);
                        LinearElement[] subGeometries = complexElement.GetSubLinearElements ();
                        LinearElement subGeometry = subGeometries [subGeometryIndex];
                        if (i == subGeometryIndexes.Count - 1)
                            {
                            lastMatchingTag = tag; // cache this tag for optimization
                            lastSubGeometries = subGeometries; // cache subgeometries collection for optimization
                            linearElements.Add (subGeometry);
                            break;
                            }
                        complexElement = subGeometry as LinearComplex;
                        }
                    }
                else
                    {
                    int subGeometryIndex = Convert.ToInt32 (tag.Attributes.GetNamedItem ("geometryIndex").Value);
                    LinearElement subGeometry = lastSubGeometries [subGeometryIndex];

                    lastMatchingTag = tag; // cache this tag for optimization
                    linearElements.Add (subGeometry);
                    }
                }
            // One match is returned directly, several are wrapped in a new LinearComplex, and no
            // match gives null.
            if (linearElements.Count == 1)
                {
                return linearElements[0];
                }
            else if (linearElements.Count > 1)
                {
                return new LinearComplex (linearElements.ToArray ());
                }
            return null;
            }

        public string GetTagString ()
            {
            return m_xmlDocument.OuterXml;
            }
        }
    }
