/*
 * Reads and writes roadway template definitions kept in XML template libraries, and turns a
 * template into corridor and offset geometry rules. Library lookups map the given path through the
 * DMS path service, fall back to the configured default library when that file is missing, and
 * detect imperial linear units from the InRoads element. Templates are found either by a backslash
 * path built from their enclosing Category names or by their oid. TemplateDefinition objects
 * convert to and from XML elements, with lengths scaled by the USfootToMeter factor for imperial
 * libraries; numbers are written in the invariant culture and read back through ConvertToDouble,
 * which needs SetDelimitor to run first. A static per-library cache records which template paths
 * were found or missing until ResetValidTemplates clears it, and further helpers query a template
 * XML fragment for point names, styles, coordinates and feature names.
 */
using Bentley.Civil.RoadwayDesigner;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.TerrainModel;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using Bentley.GeometryNET;
using System.Xml;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner
{
    /// <summary>
    /// Every member except CreateLinearTemplate is static, so the delimiter and the template cache
    /// below are shared by all callers in the process.
    /// </summary>
    public class TemplateHelpers
    {
        #region Fields
        private const string TXT_TemplateLibrary = "TemplateLibrary";
        /// <summary>
        /// Element names shared by the library searches and by SetTemplateDefinitionToXml, so what
        /// is written can be found again by the same lookups.
        /// </summary>
        private const string TXT_Template = "Template";
        private const string TXT_TemplatePoints = "Points";
        private const string TXT_TemplatePoint = "Point";
        private const string TXT_Constraint = "Constraint";
        private const string TXT_Horizontal = "Horizontal";
        /// <summary>
        /// Decimal separator of the current culture, captured by SetDelimitor and inserted by
        /// ConvertToDouble in place of "."; it must be set before any conversion.
        /// </summary>
        private static string m_delimitor = "";

        /// <summary>
        /// Per-library cache of template path lookups, keyed by the exact libPath string passed to
        /// TemplateIsInLibrary; created on first use and emptied by ResetValidTemplates.
        /// </summary>
        private static IDictionary<string, TemplateLists> s_validTemplates;
        #endregion

		#region NamedSettings functions
		/// <summary>
		/// Expands the CIVIL_ROADWAY_TEMPLATE_LIBRARY named variable; this is also the fallback
		/// library used by ValidateTemplateLibraryPath.
		/// </summary>
		public static string GetDefaultTemplateLibraryPath()
		{
			return NamedSettings.GetExpandedVariable("CIVIL_ROADWAY_TEMPLATE_LIBRARY");
		}
		/// <summary>
		/// Expands the CIVIL_OHL_STRUCTURE_LIBRARY named variable into a library path.
		/// </summary>
		public static string GetDefaultOHLStructureLibraryPath()
		{
			return NamedSettings.GetExpandedVariable("CIVIL_OHL_STRUCTURE_LIBRARY");
		}
		#endregion

		#region Template Library functions
		/// <summary>
		/// Maps a library path through the DMS path service and, when no file exists there, swaps
		/// in the default template library, mapped the same way. The fallback itself is not
		/// checked, so callers still test File.Exists on the result.
		/// </summary>
		private static string ValidateTemplateLibraryPath(string libPath)
        {
			libPath = RDManager.Instance.GetDmsPath(libPath);

			if (!File.Exists(libPath))
            {
				libPath = GetDefaultTemplateLibraryPath();                
				libPath = RDManager.Instance.GetDmsPath(libPath);
			}

            return libPath;
        }

        /// <summary>
        /// Loads the whole library, reports its unit system through isImperialUnits, and returns
        /// the outer XML of the first Template (or OHLTemplate) element whose category path equals
        /// templatePath. When the library cannot be resolved or no element matches, an empty
        /// Template element string is returned instead of null.
        /// </summary>
        public static string GetTemplateXml(string libPath, string templatePath, ref bool isImperialUnits, bool bTemplateIsOHLStructure=false)
        {
			libPath = ValidateTemplateLibraryPath(libPath);

            if (!string.IsNullOrEmpty(libPath) && File.Exists(libPath))
            {
                XmlDocument doc = new XmlDocument();
                doc.Load(libPath);

                // The flag is cleared before the scan, so a true value passed in does not survive;
                // it becomes true when any InRoads element has linearUnits equal to "Imperial". An
                // InRoads element without that attribute throws.
                XmlNodeList unitList = doc.GetElementsByTagName("InRoads");
                if (unitList != null)
                {
                    isImperialUnits = false;
                    foreach (XmlNode node in unitList)
                    {
                        if (node.Attributes.GetNamedItem("linearUnits").Value.Equals("Imperial"))
                        {
                            isImperialUnits = true;
                        }
                    }
                }

                XmlNodeList templateNodeList;
                // OHL structures are stored under a different tag, so the flag decides which
                // elements are searched; a path only matches within the chosen kind.
                if (bTemplateIsOHLStructure)
                {
                    templateNodeList = doc.GetElementsByTagName("OHLTemplate");
                }
                else
                {
                    templateNodeList = doc.GetElementsByTagName(TXT_Template);
                }

                foreach (XmlNode node in templateNodeList)
                {
                    // The comparison is exact and case-sensitive; for a Template named "Two Lane"
                    // inside Category "Lanes" inside Category "Urban" the path to pass is
                    // "Urban\Lanes\Two Lane".
                    if (GetTemplatePathFromNode(node) == templatePath)
                    {
                        return node.OuterXml;
                    }
                }
            }

            return "<Template/>";
        }

        /// <summary>
        /// Convenience overload that searches the default roadway template library and never looks
        /// at OHL templates.
        /// </summary>
        public static string GetTemplateXml(string templatePath, ref bool isImperialUnits)
        {
            return GetTemplateXml(GetDefaultTemplateLibraryPath(), templatePath, ref isImperialUnits, false);            
        }

        /// <summary>
        /// Passes the library path straight to the roadway designer manager and returns its answer
        /// unchanged.
        /// </summary>
        public static string GetActiveTemplate(string libaryPath)
        {
            return RDManager.Instance.GetActiveTemplate(libaryPath);          
        }

        /// <summary>
        /// Drops every cached lookup so the next TemplateIsInLibrary call rereads the library file;
        /// needed after a library is edited, since cached answers are never refreshed otherwise.
        /// </summary>
        public static void ResetValidTemplates()
        {
            if (s_validTemplates != null)
            {
                s_validTemplates.Clear();
            }
        }

        /// <summary>
        /// Answers whether templatePath exists in libPath, loading the XML only for paths not yet
        /// cached. A path found once is kept in Valid and one not found is kept in Invalid, so
        /// later calls for the same library and path return without touching the file. An empty
        /// libPath, or an uncached library whose file does not exist, gives false. Unlike the other
        /// lookups, libPath is used as given, without DMS mapping or the default fallback.
        /// </summary>
        public static bool TemplateIsInLibrary(string libPath, string templatePath, bool bTemplateIsOHLStructure=false)
        {
            if (string.IsNullOrEmpty(libPath)) return false;

            if (s_validTemplates == null)
            {
                s_validTemplates = new Dictionary<string, TemplateLists>();
            }

            TemplateLists lists = null;
            // A new entry is made only for an existing file; otherwise TryGetValue either finds
            // the earlier entry or leaves lists null.
            if (!s_validTemplates.ContainsKey(libPath) && File.Exists(libPath))
            {
                lists = new TemplateLists();
                s_validTemplates.Add(libPath, lists);
            }
            else
            {
                s_validTemplates.TryGetValue(libPath, out lists);
            }

            // A null lists means the library was never cached and its file is missing, so the
            // method falls through to false.
            if (lists != null)
            {
                if (lists.Valid.Contains(templatePath))
                {
                    return true;
                }
                if (lists.Invalid.Contains(templatePath))
                {
                    return false;
                }

                // Only reached for a path not yet seen for this library, so each distinct path
                // costs at most one load of the file.
                XmlDocument doc = new XmlDocument();
                doc.Load(libPath);

                XmlNodeList templateNodeList;
                if (bTemplateIsOHLStructure)
                {
                    templateNodeList = doc.GetElementsByTagName("OHLTemplate");
                }
                else
                {
                    templateNodeList = doc.GetElementsByTagName(TXT_Template);
                }

                foreach (XmlNode node in templateNodeList)
                {
                    if (GetTemplatePathFromNode(node) == templatePath)
                    {
                        lists.Valid.Add(templatePath);
                        return true;                        
                    }
                }

                // Remembering misses as well keeps repeated checks for an absent template from
                // reloading the library.
                lists.Invalid.Add(templatePath);
            }

            return false;
        }

		/// <summary>
		/// Resolves the library like GetTemplateXml and returns the category path of the first
		/// template whose oid attribute equals id, or an empty string when the file is missing or
		/// nothing matches.
		/// </summary>
		internal static string GetTemplatePathFromID(string libPath, string id, bool bTemplateIsOHLStructure=false)
		{
			libPath = ValidateTemplateLibraryPath(libPath);

            if (!string.IsNullOrEmpty(libPath) && File.Exists(libPath) )
            {
				XmlDocument doc = new XmlDocument();
                doc.Load(libPath);

                XmlNodeList templateNodeList;
                if (bTemplateIsOHLStructure)
                {
                    templateNodeList = doc.GetElementsByTagName("OHLTemplate");
                }
                else
                {
                    templateNodeList = doc.GetElementsByTagName(TXT_Template);
                }

                foreach (XmlNode node in templateNodeList)
                {
					// Every scanned element is expected to carry an oid attribute; one without it
					// makes GetNamedItem return null and the Value read throws.
					if (node.Attributes.GetNamedItem("oid").Value == id)
					{
						return GetTemplatePathFromNode(node);
					}
                }
            }

            return "";
        }

        /// <summary>
        /// Builds the backslash path of a template by walking up through its parents: a Template or
        /// OHLTemplate adds its name, a named Category adds its name plus "\", and any other node
        /// ends the walk with "". For Urban &gt; Lanes &gt; Two Lane the recursion yields "Urban\"
        /// + "Lanes\" + "Two Lane".
        /// </summary>
        private static string GetTemplatePathFromNode(XmlNode node)
        {
            if (node != null)
            {
                if (node.Name == TXT_Template || node.Name == "OHLTemplate")
                {
                    return GetTemplatePathFromNode(node.ParentNode) + node.Attributes.GetNamedItem("name").Value;
                }
                // A Category with an empty name ends the walk like the library root does, so any
                // categories above it are left out of the path.
                if (node.Name == "Category" && !string.IsNullOrEmpty(node.Attributes.GetNamedItem("name").Value))
                {
                    return GetTemplatePathFromNode(node.ParentNode) + node.Attributes.GetNamedItem("name").Value + "\\";
                }
            }

            return "";
        }

        /// <summary>
        /// Creates a Template or OHLTemplate element owned by xmlDoc from the definition: template
        /// attributes first, then a Points element with one Point per template point and up to two
        /// Constraint children each, then a Components element with vertices and an optional end
        /// condition target. Returns null for a null template. The node is not appended anywhere;
        /// the caller must insert it into xmlDoc.
        /// </summary>
        public static XmlNode SetTemplateDefinitionToXml(XmlDocument xmlDoc, TemplateDefinition template, bool bIsImperial, bool bTemplateIsOHLStructure=false)
        {
            if( template == null) return null;
                       
            // Stored lengths are in meters; dividing by the factor writes them in the library's
            // feet, so with a factor near 0.3048 a point x of 3.048 m is written as about 10.
            double meterConversion = 1;
            if (bIsImperial)
            {
                meterConversion = LinearGeometry.BCConversion.USfootToMeter(1);
            }

            // Numbers are written with the invariant culture, so "." is the separator in any
            // culture. The separator is refreshed here for a later ConvertToDouble.
            SetDelimitor();

            // The element tag follows the flag so the written template is found by the same
            // lookups that search OHLTemplate or Template elements.
            XmlNode templateNode;
            if (bTemplateIsOHLStructure)
            {
                templateNode = xmlDoc.CreateNode(XmlNodeType.Element, "OHLTemplate", "");
            }
            else
            {
                templateNode = xmlDoc.CreateNode(XmlNodeType.Element, TXT_Template, "");
            }

            XmlAttribute att = null;

            // Name
            att = xmlDoc.CreateAttribute("name");
            // The name is always written, empty when null, because GetTemplateDefinitionFromXML
            // returns null for a template with no name.
            att.Value = template.Name == null ? "" : template.Name.ToString();
            templateNode.Attributes.Append(att);

            // Revised By
            if (!string.IsNullOrEmpty(template.LastRevisedBy))
            {
                att = xmlDoc.CreateAttribute("lastRevisedBy");
                att.Value = template.LastRevisedBy.ToString();
                templateNode.Attributes.Append(att);
            }

            // Is Tunnel template
            att = xmlDoc.CreateAttribute("isTunnelTemplate");
            att.Value = template.IsTunnelTemplate.ToString();
            templateNode.Attributes.Append(att);

            // Properties Link
            if (!string.IsNullOrEmpty(template.PropertiesLink))
            {
                att = xmlDoc.CreateAttribute("propertiesLink");
                att.Value = template.PropertiesLink.ToString();
                templateNode.Attributes.Append(att);
            }

            // DY
            att = xmlDoc.CreateAttribute("translationDY");
            // The translation values are written without the unit factor, and
            // GetTemplateDefinitionFromXML reads them back the same way, so they round-trip in the
            // units they are held in.
            att.Value = template.TranslationDY.ToString(CultureInfo.InvariantCulture);
            templateNode.Attributes.Append(att);

            // DX
            att = xmlDoc.CreateAttribute("translationDX");
            att.Value = template.TranslationDX.ToString(CultureInfo.InvariantCulture);
            templateNode.Attributes.Append(att);

            // OID
            if (!string.IsNullOrEmpty(template.Oid))
            {
                att = xmlDoc.CreateAttribute("oid");
                att.Value = template.Oid.ToString();
                templateNode.Attributes.Append(att);
            }

            // Description
            if (!string.IsNullOrEmpty(template.Description))
            {
                att = xmlDoc.CreateAttribute("description");
                att.Value = template.Description.ToString();
                templateNode.Attributes.Append(att);
            }

            // Drag Point
            if (!string.IsNullOrEmpty(template.DragPoint))
            {
                att = xmlDoc.CreateAttribute("dragPoint");
                att.Value = template.DragPoint.ToString();
                templateNode.Attributes.Append(att);
            }

            // The Points element is written before Components, and the reader relies on that
            // content: vertices refer to point names that must already exist in the template.
            XmlNode pointsNode = xmlDoc.CreateNode(XmlNodeType.Element, TXT_TemplatePoints, "");
            templateNode.AppendChild(pointsNode);

            foreach (TemplatePoint pt in template.TemplatePoints)
            {
                XmlNode ptNode = xmlDoc.CreateNode(XmlNodeType.Element, TXT_TemplatePoint, "");
                pointsNode.AppendChild(ptNode);

                // Name
                att = xmlDoc.CreateAttribute("name");
                att.Value = pt.Name == null ? "" : pt.Name.ToString();
                ptNode.Attributes.Append(att);

                // Y
                att = xmlDoc.CreateAttribute("y");
                
                // Only the point coordinates, styleConstraintRange and non-slope constraint values
                // are divided by the factor; the reader multiplies exactly these back.
                att.Value = (pt.Y / meterConversion).ToString(CultureInfo.InvariantCulture);
                ptNode.Attributes.Append(att);

                // X
                att = xmlDoc.CreateAttribute("x");
                
                att.Value = (pt.X / meterConversion).ToString(CultureInfo.InvariantCulture);
                ptNode.Attributes.Append(att);

                // IncludeInSubgrade
                att = xmlDoc.CreateAttribute("includeInSubgrade");
                // Written unconditionally because GetTemplateDefinitionFromXML reads
                // includeInSubgrade without a null check and would throw on a missing attribute.
                att.Value = pt.IncludeInSubgrade.ToString();
                ptNode.Attributes.Append(att);

                // StyleName
                if (!string.IsNullOrEmpty(pt.StyleName))
                {
                    att = xmlDoc.CreateAttribute("style");
                    att.Value = pt.StyleName.ToString();
                    ptNode.Attributes.Append(att);
                }

                // FeatureName
                att = xmlDoc.CreateAttribute("featureName");
                // featureName is always present, empty when unset, since the reader also requires
                // this attribute when it builds each point.
                att.Value = (string.IsNullOrEmpty(pt.FeatureName)) ? "" : pt.FeatureName;
                ptNode.Attributes.Append(att);

                // SuperelevationFlag
                att = xmlDoc.CreateAttribute("superelevationFlag");
                att.Value = pt.SuperelvationFlag.ToString();
                ptNode.Attributes.Append(att);

                // Horizontal Style Selection Target
                if (!string.IsNullOrEmpty(pt.StyleConstraintName))
                {
                    att = xmlDoc.CreateAttribute("styleConstraintName");
                    att.Value = pt.StyleConstraintName.ToString();
                    ptNode.Attributes.Append(att);
                }

                // Horizontal Style Selection Mode
                if (!string.IsNullOrEmpty(pt.StyleConstraintMode))
                {
                    att = xmlDoc.CreateAttribute("styleConstraintMode");
                    att.Value = pt.StyleConstraintMode.ToString();
                    ptNode.Attributes.Append(att);
                }

                // Horizontal Style Selection Range
                att = xmlDoc.CreateAttribute("styleConstraintRange");
                // A length like the coordinates, so it is scaled; with the factor near 0.3048 a
                // range of 1.524 m is stored as about 5.
                att.Value = (pt.StyleConstraintRange / meterConversion).ToString(CultureInfo.InvariantCulture);
                ptNode.Attributes.Append(att);

                // TopPoint Flag
                att=xmlDoc.CreateAttribute("isTopPoint");
				att.Value = pt.IsTopPoint.ToString();
                ptNode.Attributes.Append(att);

                // Parametric Flag
                att=xmlDoc.CreateAttribute("controlledByParametric");
				att.Value = pt.ControlledByParametric.ToString();
                ptNode.Attributes.Append(att);

                // YFlag
                att=xmlDoc.CreateAttribute("YByExternalControl");
				att.Value = pt.YByExternalControl.ToString();
                ptNode.Attributes.Append(att);

                // XFlag
                att=xmlDoc.CreateAttribute("XByExternalControl");
				att.Value = pt.XByExternalControl.ToString();
                ptNode.Attributes.Append(att);

                // TransitionY
                att=xmlDoc.CreateAttribute("transitionY");
				// The transition values and superNonLinearLength are written without scaling,
				// matching the unscaled reads in GetTemplateDefinitionFromXML.
				att.Value = pt.TransitionY.ToString(CultureInfo.InvariantCulture);
                ptNode.Attributes.Append(att);

                // TransitionX
                att=xmlDoc.CreateAttribute("transitionX");
				att.Value = pt.TransitionX.ToString(CultureInfo.InvariantCulture);
                ptNode.Attributes.Append(att);

                // SuperelevationNonLinear
                att=xmlDoc.CreateAttribute("superNonLinearLength");
				att.Value = pt.SuperNonLinearLength.ToString(CultureInfo.InvariantCulture);
                ptNode.Attributes.Append(att);

                // IsPartOfBackbone
                att = xmlDoc.CreateAttribute("isPartOfBackbone");
                att.Value = pt.IsPartOfBackbone.ToString();
                ptNode.Attributes.Append(att);

                // subgradeName
                att = xmlDoc.CreateAttribute("subgradeName");
                att.Value = (string.IsNullOrEmpty(pt.SubgradeName)) ? "" : pt.SubgradeName.ToString();
                ptNode.Attributes.Append(att);

                // StylePath
                if (!string.IsNullOrEmpty(pt.StylePath))
                {
                    att = xmlDoc.CreateAttribute("stylePath");
                    att.Value = pt.StylePath.ToString();
                    ptNode.Attributes.Append(att);
                }

                // doNotConstruct
                att = xmlDoc.CreateAttribute("doNotConstruct");
                att.Value = pt.DoNotConstruct.ToString();
                ptNode.Attributes.Append(att);

                // seekIntersection
                att = xmlDoc.CreateAttribute("seekIntersection");
                att.Value = pt.SeekIntersection.ToString();
                ptNode.Attributes.Append(att);

                // placePointAtIntersection
                att = xmlDoc.CreateAttribute("placePointAtIntersection");
                att.Value = pt.PlacePointAtIntersection.ToString();
                ptNode.Attributes.Append(att);

                // infinteWidth
                att = xmlDoc.CreateAttribute("infinteWidth");
                att.Value = pt.InfinteWidth.ToString();
                ptNode.Attributes.Append(att);

                // Each of the two constraints becomes its own Constraint element in order, and the
                // reader treats the first Constraint as Constraint1 and the next as Constraint2,
                // so the order here matters.
                TemplatePointConstraint tempCon1 = pt.Constraint1;
                if (tempCon1 != null)
                {
                    XmlNode conNode1 = xmlDoc.CreateNode(XmlNodeType.Element, TXT_Constraint, "");
                    ptNode.AppendChild(conNode1);
                    att = xmlDoc.CreateAttribute("parent");
                    att.Value = tempCon1.ParentPointName.ToString();
                    conNode1.Attributes.Append(att);

                    att = xmlDoc.CreateAttribute("value");
                    // A slope is a ratio and does not depend on the length unit, so only non-slope
                    // values are converted; a slope of -0.02 is written as -0.02 in either unit
                    // system.
                    if (!tempCon1.IsSlope)
                    {
                        att.Value = (tempCon1.Value / meterConversion).ToString(CultureInfo.InvariantCulture);
                    }
                    else
                    {
                        att.Value = tempCon1.Value.ToString(CultureInfo.InvariantCulture);
                    }
                    conNode1.Attributes.Append(att);

                    att = xmlDoc.CreateAttribute("type");
                    att.Value = tempCon1.Type.ToString();
                    conNode1.Attributes.Append(att);

                    if (!string.IsNullOrEmpty(tempCon1.ParametricLabel))
                    {
                        att = xmlDoc.CreateAttribute("parametricLabel");
                        att.Value = tempCon1.ParametricLabel.ToString();
                        conNode1.Attributes.Append(att);
                    }

                    if (!string.IsNullOrEmpty(tempCon1.ParentPointName2))
                    {
                        att = xmlDoc.CreateAttribute("parent2");
                        att.Value = tempCon1.ParentPointName2.ToString();
                        conNode1.Attributes.Append(att);
                    }
                }

                TemplatePointConstraint tempCon2 = pt.Constraint2;
                if (tempCon2 != null)
                {
                    XmlNode conNode2 = xmlDoc.CreateNode(XmlNodeType.Element, TXT_Constraint, "");
                    ptNode.AppendChild(conNode2);
                    att = xmlDoc.CreateAttribute("parent");
                    att.Value = tempCon2.ParentPointName.ToString();
                    conNode2.Attributes.Append(att);

                    att = xmlDoc.CreateAttribute("value");
                    if (!tempCon2.IsSlope)
                    {
                        att.Value = (tempCon2.Value / meterConversion).ToString(CultureInfo.InvariantCulture);
                    }
                    else
                    {
                        att.Value = tempCon2.Value.ToString(CultureInfo.InvariantCulture);
                    }
                    conNode2.Attributes.Append(att);

                    att = xmlDoc.CreateAttribute("type");
                    att.Value = tempCon2.Type.ToString();
                    conNode2.Attributes.Append(att);

                    if (!string.IsNullOrEmpty(tempCon2.ParametricLabel))
                    {
                        att = xmlDoc.CreateAttribute("parametricLabel");
                        att.Value = tempCon2.ParametricLabel.ToString();
                        conNode2.Attributes.Append(att);
                    }

                    if (!string.IsNullOrEmpty(tempCon2.ParentPointName2))
                    {
                        att = xmlDoc.CreateAttribute("parent2");
                        att.Value = tempCon2.ParentPointName2.ToString();
                        conNode2.Attributes.Append(att);
                    }
                }
            }

            // Components are written after all points; each Vertex only stores a point name, which
            // the reader resolves against the points it has already loaded.
            XmlNode componentsNode = xmlDoc.CreateNode(XmlNodeType.Element, "Components", "");
            templateNode.AppendChild(componentsNode);

            foreach (TemplateComponentDefinition templateComponent in template.TemplateComponentDefinitions)
            {
                XmlNode componentNode = xmlDoc.CreateNode(XmlNodeType.Element, "Component", "");
                componentsNode.AppendChild(componentNode);

                // Name
                att = xmlDoc.CreateAttribute("name");
                att.Value = templateComponent.ComponentName == null ? "" : templateComponent.ComponentName.ToString();
                componentNode.Attributes.Append(att);

                // Material Name
                if (!string.IsNullOrEmpty(templateComponent.MaterialName))
                {
                    att = xmlDoc.CreateAttribute("material");
                    att.Value = templateComponent.MaterialName.ToString();
                    componentNode.Attributes.Append(att);
                }

                // IsClosed
                att = xmlDoc.CreateAttribute("isClosed");
                att.Value = templateComponent.IsClosed.ToString();
                componentNode.Attributes.Append(att);

                // Parent Component
                if (!string.IsNullOrEmpty(templateComponent.ParentComponent))
                {
                    att = xmlDoc.CreateAttribute("parentComponent");
                    att.Value = templateComponent.ParentComponent.ToString();
                    componentNode.Attributes.Append(att);
                }

                // Description
                if (!string.IsNullOrEmpty(templateComponent.Description))
                {
                    att = xmlDoc.CreateAttribute("description");
                    att.Value = templateComponent.Description.ToString();
                    componentNode.Attributes.Append(att);
                }

                // Type
                if (!string.IsNullOrEmpty(templateComponent.Type))
                {
                    att = xmlDoc.CreateAttribute("type");
                    att.Value = templateComponent.Type.ToString();
                    componentNode.Attributes.Append(att);
                    // The radius is written only for Circular components, and the reader demands
                    // it for that type, so a Circular component always carries one here.
                    if (templateComponent.Type == "Circular")
                    {
                        att = xmlDoc.CreateAttribute("radius");
                        att.Value = templateComponent.Radius.ToString(CultureInfo.InvariantCulture);
                        componentNode.Attributes.Append(att);
                    }
                }

                // DisplayExpression
                if(!string.IsNullOrEmpty(templateComponent.DisplayExpression))
                {
                    att = xmlDoc.CreateAttribute("displayExpression");
                    att.Value = templateComponent.DisplayExpression.ToString();
                    componentNode.Attributes.Append(att);
                }

                // SuperelevationNonLinear
                att = xmlDoc.CreateAttribute("useSuperNonLinearLength");
                att.Value = templateComponent.UseSuperNonLinearLength.ToString();
                componentNode.Attributes.Append(att);

                // ExcludeFromTopBottom
                att = xmlDoc.CreateAttribute("excludeFromTopBottomMesh");
                att.Value = templateComponent.ExcludeFromTopBottomMesh.ToString();
                componentNode.Attributes.Append(att);

                // materialPath
                if (!string.IsNullOrEmpty(templateComponent.MaterialPath))
                {
                    att = xmlDoc.CreateAttribute("materialPath");
                    att.Value = templateComponent.MaterialPath.ToString();
                    componentNode.Attributes.Append(att);
                }

                // NameOverride
                if(!string.IsNullOrEmpty(templateComponent.NameOverride))
                {
                    att = xmlDoc.CreateAttribute("nameOverride");
                    att.Value = templateComponent.NameOverride.ToString();
                    componentNode.Attributes.Append(att);
                }

                // Vertices keep the component's order, which the reader preserves when it adds
                // them back to ComponentVertices.
                foreach (VertexDefinition vertex in templateComponent.ComponentVertices)
                {
                    XmlNode vertexNode = xmlDoc.CreateNode(XmlNodeType.Element, "Vertex", "");
                    componentNode.AppendChild(vertexNode);

                    // Name
                    att = xmlDoc.CreateAttribute("name");
                    att.Value = vertex.VertexName.ToString();
                    vertexNode.Attributes.Append(att);

                    // FilletLength
                    att = xmlDoc.CreateAttribute("filletTangentLength");
                    att.Value = vertex.FilletLength.ToString(CultureInfo.InvariantCulture);
                    vertexNode.Attributes.Append(att);

                    // The arcPoint attribute appears only when the vertex has an arc point; the
                    // reader picks the three-argument VertexDefinition constructor exactly when it
                    // is present.
                    if (vertex.HasArcPoint())
                    {
                        // ArcPointName
                        att = xmlDoc.CreateAttribute("arcPoint");
                        att.Value = vertex.ArcPointName.ToString();
                        vertexNode.Attributes.Append(att);
                    }
                }

                // A target is written only for end condition components that have one; the reader
                // restores a target whenever an EndConditionTarget child exists.
                if (templateComponent.IsEndConditionComponent && (templateComponent.EndConditionTarget != null))
                {

                    XmlNode ecNode = xmlDoc.CreateNode(XmlNodeType.Element, "EndConditionTarget", "");
                    componentNode.AppendChild(ecNode);

                    //targetName
                    att = xmlDoc.CreateAttribute("targetName");
                    // Apart from targetParentName, every target attribute is always written, since
                    // the reader requires each of them.
                    att.Value = templateComponent.EndConditionTarget.TargetName;
                    ecNode.Attributes.Append(att);

                    //Assembly Component Name for targetName
                    if (!string.IsNullOrEmpty(templateComponent.EndConditionTarget.ParentName))
                    {
                        att = xmlDoc.CreateAttribute("targetParentName");
                        att.Value = templateComponent.EndConditionTarget.ParentName;
                        ecNode.Attributes.Append(att);
                    }

                    //horzOffset
                    att = xmlDoc.CreateAttribute("horzOffset");
                    att.Value = templateComponent.EndConditionTarget.HorizontalOffset.ToString(CultureInfo.InvariantCulture);
                    ecNode.Attributes.Append(att);

                    //vertOffset
                    att = xmlDoc.CreateAttribute("vertOffset");
                    att.Value = templateComponent.EndConditionTarget.VerticalOffset.ToString(CultureInfo.InvariantCulture);
                    ecNode.Attributes.Append(att);

                    //maxBenchingSteps
                    att = xmlDoc.CreateAttribute("maximumBenchSteps");
                    att.Value = templateComponent.EndConditionTarget.MaximumBenchingSteps.ToString();
                    ecNode.Attributes.Append(att);

                    //benchDatum
                    att = xmlDoc.CreateAttribute("benchDatum");
                    att.Value = templateComponent.EndConditionTarget.BenchDatum.ToString(CultureInfo.InvariantCulture);
                    ecNode.Attributes.Append(att);

                    //benchStep
                    att = xmlDoc.CreateAttribute("benchStep");
                    att.Value = templateComponent.EndConditionTarget.BenchStep.ToString(CultureInfo.InvariantCulture);
                    ecNode.Attributes.Append(att);

                    //datumPointName
                    att = xmlDoc.CreateAttribute("datumPointName");
                    att.Value = templateComponent.EndConditionTarget.DatumPointName.ToString();
                    ecNode.Attributes.Append(att);

                    //slopeRoundingLength
                    att = xmlDoc.CreateAttribute("slopeRoundingLength");
                    att.Value = templateComponent.EndConditionTarget.SlopeRoundingLength.ToString(CultureInfo.InvariantCulture);
                    ecNode.Attributes.Append(att);

                    //priority
                    att = xmlDoc.CreateAttribute("priority");
                    att.Value = templateComponent.EndConditionTarget.Priority.ToString();
                    ecNode.Attributes.Append(att);

                    //targetType
                    att = xmlDoc.CreateAttribute("targetType");
                    att.Value = templateComponent.EndConditionTarget.TargetType;
                    ecNode.Attributes.Append(att);

                    //useBenching
                    att = xmlDoc.CreateAttribute("useBenching");
                    att.Value = templateComponent.EndConditionTarget.UseBenching.ToString();
                    ecNode.Attributes.Append(att);

                    //datumType
                    att = xmlDoc.CreateAttribute("datumType");
                    att.Value = templateComponent.EndConditionTarget.DatumType;
                    ecNode.Attributes.Append(att);
                }
            }

            // The detached node is handed back for the caller to place, for example under a
            // library or category element.
            return templateNode;
        }

        /// <summary>
        /// This returns null for a null node or a template with no name. Otherwise it rebuilds the
        /// definition, multiplying lengths by the foot-to-meter factor when bIsImperial is set.
        /// Missing required attributes (point name, featureName, includeInSubgrade, x, y;
        /// component name, type, isClosed) throw NullReferenceException.
        /// </summary>
        public static TemplateDefinition GetTemplateDefinitionFromXML(XmlNode templateNode, bool bIsImperial)
        {
            if(templateNode == null) return null;            

            string name = templateNode.Attributes.GetNamedItem("name")?.Value;
            if (string.IsNullOrEmpty(name)) return null;

            double meterConversion = 1;
            if (bIsImperial)
            {
                meterConversion = LinearGeometry.BCConversion.USfootToMeter(1);
            }            

            // ConvertToDouble depends on the delimiter captured here, so it runs before any
            // numeric attribute is read.
            SetDelimitor();
            TemplateDefinition template = new TemplateDefinition(name);

            // Revised By
            if (templateNode.Attributes["lastRevisedBy"] != null)
            {
                template.LastRevisedBy = templateNode.Attributes["lastRevisedBy"].Value;
            }

            if (templateNode.Attributes["isTunnelTemplate"] != null)
            {
                template.IsTunnelTemplate = Convert.ToBoolean(templateNode.Attributes["isTunnelTemplate"].Value);
            }

            if (templateNode.Attributes["propertiesLink"] != null)
            {
                template.PropertiesLink = templateNode.Attributes["propertiesLink"].Value;
            }
			
            // Optional template attributes keep their constructor defaults when absent;
            // translations are taken as written, without the unit factor.
            if (templateNode.Attributes["translationDY"] != null)
            {
                template.TranslationDY = ConvertToDouble(templateNode.Attributes["translationDY"].Value);
            }
			
            if (templateNode.Attributes["translationDX"] != null)
            {
                template.TranslationDX = ConvertToDouble(templateNode.Attributes["translationDX"].Value);
            }
			
            if (templateNode.Attributes["oid"] != null)
            {
                template.Oid = templateNode.Attributes["oid"].Value;
            }
			
            if (templateNode.Attributes["description"] != null)
            {
                template.Description = templateNode.Attributes["description"].Value;
            }
			
            if (templateNode.Attributes["dragPoint"] != null)
            {
                template.DragPoint = templateNode.Attributes["dragPoint"].Value;
            }

            // The relative path only takes Point elements directly under this template's own
            // Points child, so points of other templates in the same document are not picked up.
            XmlNodeList pointNodes = templateNode.SelectNodes("Points/Point");
            foreach (XmlNode ptNode in pointNodes)
            {
                XmlNodeList constraintNodes = ptNode.SelectNodes(TXT_Constraint);
                TemplatePointConstraint con1 = null;
                TemplatePointConstraint con2 = null;

                // Constraints are read in document order and rebuilt with the unit factor applied
                // to non-slope values, mirroring the writer.
                foreach (XmlNode con in constraintNodes)
                {
                    string parent = string.Empty;
                    if (con.Attributes["parent"] != null)
                    {
                        parent = con.Attributes["parent"].Value;
                    }

                    // The first Constraint fills con1 and every later one replaces con2, so with
                    // three constraints the third one wins as con2.
                    if (con1 == null)

                    {
                        // The value and type attributes are required here; only parent,
                        // parametricLabel and parent2 are optional.
                        double value = ConvertToDouble(con.Attributes["value"].Value);
                        // Slope values stay as ratios, other values are lengths and go back to
                        // meters: 10 in an imperial library becomes about 3.048.
                        if (con.Attributes["type"].Value != "Slope")
                        {
                            value *= meterConversion;
                        }
                        
                        con1 = new TemplatePointConstraint(con.Attributes["type"].Value, value, parent);
                        if (con.Attributes["parametricLabel"] !=null)
                        {
                            con1.ParametricLabel = con.Attributes["parametricLabel"].Value;
                        }
                        if (con.Attributes["parent2"] != null)
                        {
                            con1.ParentPointName2 = con.Attributes["parent2"].Value;
                        }
                    }
                    else
                    {
                        double value = ConvertToDouble(con.Attributes["value"].Value);
                        if (con.Attributes["type"].Value != "Slope")
                        {
                            value *= meterConversion;
                        }

                        con2 = new TemplatePointConstraint(con.Attributes["type"].Value, value, parent);
                        if (con.Attributes["parametricLabel"] != null)
                        {
                            con2.ParametricLabel = con.Attributes["parametricLabel"].Value;
                        }                        
                        if (con.Attributes["parent2"] != null)
                        {
                            con2.ParentPointName2 = con.Attributes["parent2"].Value;
                        }                        
                    }
                }

                // Defaults used when the optional style and superelevation attributes are missing,
                // giving a point with no style constraint and a flag of 0.
                int superelevationFlag = 0;
                string styleName = string.Empty;
                string styleMode = string.Empty;
                double styleRange = 0;

                if (ptNode.Attributes["superelevationFlag"] != null)
                {
                    superelevationFlag = Convert.ToInt32(ptNode.Attributes["superelevationFlag"].Value);
                }

                if (ptNode.Attributes["styleConstraintName"] != null)
                {
                    styleName = ptNode.Attributes["styleConstraintName"].Value;
                }

                if (ptNode.Attributes["styleConstraintMode"] != null)
                {
                    styleMode = ptNode.Attributes["styleConstraintMode"].Value;
                }

                if (ptNode.Attributes["styleConstraintRange"] != null)
                {
                    // The range is a length, so it is scaled back to meters like the coordinates.
                    styleRange = ConvertToDouble(ptNode.Attributes["styleConstraintRange"].Value) * meterConversion;
                }

                // The x and y coordinates are scaled to meters here; an absent style attribute
                // becomes an empty style name instead of failing.
                TemplatePoint pt = new TemplatePoint(ptNode.Attributes["name"].Value, ptNode.Attributes["featureName"].Value,
                    ptNode.Attributes["style"]?.Value ?? string.Empty, Convert.ToBoolean(ptNode.Attributes["includeInSubgrade"].Value),
                    ConvertToDouble(ptNode.Attributes["x"].Value) * meterConversion, ConvertToDouble(ptNode.Attributes["y"].Value) * meterConversion,
                    superelevationFlag, styleName, styleMode, styleRange, con1, con2);

                if (ptNode.Attributes["isTopPoint"] != null)
                {
					pt.IsTopPoint = Convert.ToBoolean(ptNode.Attributes["isTopPoint"].Value);
                }

                if (ptNode.Attributes["controlledByParametric"] != null)
                {
					pt.ControlledByParametric = Convert.ToInt32(ptNode.Attributes["controlledByParametric"].Value);
                }

                if (ptNode.Attributes["YByExternalControl"] != null)
                {
					pt.YByExternalControl = Convert.ToBoolean(ptNode.Attributes["YByExternalControl"].Value);
                }

                if (ptNode.Attributes["XByExternalControl"] != null)
                {
					pt.XByExternalControl = Convert.ToBoolean(ptNode.Attributes["XByExternalControl"].Value);
                }

                // Transition values and superNonLinearLength are not scaled, matching how
                // SetTemplateDefinitionToXml writes them.
                if (ptNode.Attributes["transitionY"] != null)
                {
					pt.TransitionY = ConvertToDouble(ptNode.Attributes["transitionY"].Value);
                }

                if (ptNode.Attributes["transitionX"] != null)
                {
					pt.TransitionX = ConvertToDouble(ptNode.Attributes["transitionX"].Value);
                }

                if (ptNode.Attributes["superNonLinearLength"] != null)
                {
					pt.SuperNonLinearLength = ConvertToDouble(ptNode.Attributes["superNonLinearLength"].Value);
                }

                if (ptNode.Attributes["isPartOfBackbone"] != null)
                {
                    pt.IsPartOfBackbone = Convert.ToBoolean(ptNode.Attributes["isPartOfBackbone"].Value);
                }

                if (ptNode.Attributes["subgradeName"] != null)
                {
                    pt.SubgradeName = ptNode.Attributes["subgradeName"].Value;
                }

                if (ptNode.Attributes["stylePath"] != null)
                {
                    pt.StylePath = ptNode.Attributes["stylePath"].Value;
                }

                if (ptNode.Attributes["doNotConstruct"] != null)
                {
                    pt.DoNotConstruct = Convert.ToBoolean(ptNode.Attributes["doNotConstruct"].Value);
                }

                if (ptNode.Attributes["seekIntersection"] != null)
                {
                    pt.SeekIntersection = Convert.ToBoolean(ptNode.Attributes["seekIntersection"].Value);
                }

                if (ptNode.Attributes["placePointAtIntersection"] != null)
                {
                    pt.PlacePointAtIntersection = Convert.ToBoolean(ptNode.Attributes["placePointAtIntersection"].Value);
                }

                if (ptNode.Attributes["infinteWidth"] != null)
                {
                    pt.InfinteWidth = Convert.ToBoolean(ptNode.Attributes["infinteWidth"].Value);
                }

                // The back reference is set before the point joins the list, so every stored point
                // knows its template.
                pt.ParentTemplate = template;
                template.TemplatePoints.Add(pt);
            }
            
            // Components are read only after every point is in the template, which lets vertex
            // names be resolved with GetPointByName.
            XmlNodeList componentNodes = templateNode.SelectNodes("Components/Component");
            foreach (XmlNode compNode in componentNodes)
            {
                string displaySt="";
                string parentName="";

                if (compNode.Attributes["displayExpression"] != null)
                {
                    displaySt = compNode.Attributes["displayExpression"].Value;
                }

                 if (compNode.Attributes["parentComponent"] != null)
                {
                    parentName = compNode.Attributes["parentComponent"].Value;
                }

                // The name, type and isClosed attributes are required by this call; isClosed is
                // compared in lower case, so "True" and "true" both give true and anything else
                // gives false.
                TemplateComponentDefinition comp = new TemplateComponentDefinition(compNode.Attributes["name"].Value,
                    compNode.Attributes["material"]?.Value ?? string.Empty,compNode.Attributes["type"].Value,
                    compNode.Attributes["isClosed"].Value.ToLower() == "true", displaySt, parentName);

                if (compNode.Attributes["description"] != null)
                {
                    comp.Description = compNode.Attributes["description"].Value;
                }


                if (compNode.Attributes["type"] != null)
                {
                    comp.Type = compNode.Attributes["type"].Value;
                    // A Circular component must carry a radius attribute, otherwise reading its
                    // Value throws; other types leave Radius unset.
                    if (comp.Type == "Circular")
                    {
                        comp.Radius = ConvertToDouble(compNode.Attributes["radius"].Value);
                    }
                }

                

                if (compNode.Attributes["useSuperNonLinearLength"] != null)
                {
                    comp.UseSuperNonLinearLength = Convert.ToBoolean(compNode.Attributes["useSuperNonLinearLength"].Value);
                }

                if (compNode.Attributes["excludeFromTopBottomMesh"] != null)
                {
                    comp.ExcludeFromTopBottomMesh = Convert.ToBoolean(compNode.Attributes["excludeFromTopBottomMesh"].Value);
                }

                if (compNode.Attributes["materialPath"] != null)
                {
                    comp.MaterialPath=compNode.Attributes["materialPath"].Value;
                }

                if(compNode.Attributes["nameOverride"]!=null)
                {
                    comp.NameOverride = compNode.Attributes["nameOverride"].Value;
                }

                // Vertices without a name attribute are skipped, so the component may end up with
                // fewer vertices than the XML lists.
                XmlNodeList vertexNodes = compNode.SelectNodes("Vertex");
                foreach (XmlNode vNode in vertexNodes)
                {
                    if (vNode.Attributes["name"] != null)
                    {
                        // The point is looked up among the points already loaded; a name not found
                        // there is passed on as whatever GetPointByName returns.
                        TemplatePoint vPt = template.GetPointByName(vNode.Attributes["name"].Value);
                        

                        string filletTangentLength = vNode.Attributes["filletTangentLength"]?.Value;
                        VertexDefinition vertex = null;
                        // A missing filletTangentLength gives a fillet of 0; the value is not
                        // scaled, matching the writer.
                        double fillet = filletTangentLength == null ? 0 : ConvertToDouble(filletTangentLength);
                        if (vNode.Attributes["arcPoint"] == null)
                        {
                            vertex = new VertexDefinition(vPt, fillet);
                        }
                        else
                        {
                            TemplatePoint tempArcPoint = template.GetPointByName(vNode.Attributes["arcPoint"].Value);
                            vertex = new VertexDefinition(vPt, fillet, tempArcPoint);
                        }

                        if (vertex != null)
                        {
                            comp.ComponentVertices.Add(vertex);
                        }
                    }
                }

                // Only the first EndConditionTarget element is used, and all its attributes except
                // targetParentName are required.
                XmlNodeList ectList = compNode.SelectNodes("EndConditionTarget");
                if (ectList.Count > 0)
                {
                    XmlNode conNode = ectList[0];
                    string targetName = conNode.Attributes["targetName"].Value;
                    double horizontalOffset = ConvertToDouble(conNode.Attributes["horzOffset"].Value);
                    double verticalOffset = ConvertToDouble(conNode.Attributes["vertOffset"].Value);
                    // The integer fields go through int.Parse, so a malformed value throws instead
                    // of falling back to 0 as ConvertToDouble would.
                    int maximumBenchingSteps = int.Parse(conNode.Attributes["maximumBenchSteps"].Value);
                    double benchDatum = ConvertToDouble(conNode.Attributes["benchDatum"].Value);
                    double benchStep = ConvertToDouble(conNode.Attributes["benchStep"].Value);
                    double slopeRoundingLength = ConvertToDouble(conNode.Attributes["slopeRoundingLength"].Value);
                    int priority = int.Parse(conNode.Attributes["priority"].Value);
                    string targetType = conNode.Attributes["targetType"].Value;
                    // Compared in lower case, so the "True" written by bool.ToString reads back as
                    // true.
                    bool useBenching = conNode.Attributes["useBenching"].Value.ToLower() == "true";
                    string datumType = conNode.Attributes["datumType"].Value;


                    EndConditionTargetDefinition ect = new EndConditionTargetDefinition(targetName,
                                             horizontalOffset, verticalOffset, maximumBenchingSteps,
                                             benchDatum, benchStep, slopeRoundingLength,
                                             priority, targetType, useBenching, datumType);

                    if (conNode.Attributes["targetParentName"] != null)
                    {
                        ect.ParentName = conNode.Attributes["targetParentName"].Value;
                    }

                    comp.EndConditionTarget = ect;
                }

                // The back reference is set before the component is registered with the template.
                comp.ParentTemplate = template;
                template.AddComponentDefinition(comp);
            }

            return template;
        }

        /// <summary>
        /// Finds a template by oid and rebuilds it. Arguments are evaluated left to right, so
        /// GetTemplateNodeByID has already set tempBool from the library's units when the second
        /// argument is read; a missing node gives null.
        /// </summary>
        public static TemplateDefinition ReadFromTemplateLibrary(string libPath, string id)
        {
            bool tempBool = false;
            return GetTemplateDefinitionFromXML(GetTemplateNodeByID(libPath, id, ref tempBool), tempBool);
        }

        /// <summary>
        /// Returns the first Template element whose oid equals the given value, with bIsImperial
        /// set from the library's InRoads elements, or null when either argument is empty, the
        /// resolved file is missing, no element matches, or any exception is raised while loading
        /// or searching.
        /// </summary>
        public static XmlNode GetTemplateNodeByID(string libPath, string oid, ref bool bIsImperial) 
        {
            try
            {
                if (string.IsNullOrEmpty(libPath) || string.IsNullOrEmpty(oid))
                {
                    return null;
                }

				// The path is resolved like the other lookups, so a missing library falls back to
				// the default template library.
				libPath = ValidateTemplateLibraryPath(libPath);

				if (File.Exists(libPath))
                {
                    XmlDocument doc = new XmlDocument();
                    doc.Load(libPath);

                    XmlNodeList unitList = doc.GetElementsByTagName("InRoads");
                    if (unitList != null)
                    {
                        bIsImperial = false;
                        foreach (XmlNode node in unitList)
                        {
                            if (node.Attributes.GetNamedItem("linearUnits").Value.Equals("Imperial"))
                            {
                                bIsImperial = true;
                            }
                        }
                    }

                    // The oid is quoted by ParseXpathString, so an apostrophe in it does not break
                    // the expression; only Template elements are searched, not OHLTemplate.
                    return doc.SelectSingleNode("//Template[@oid=" + ParseXpathString(oid) + "]");
                }
            }
            catch (Exception) {}

            // Reached for empty arguments, a missing file, or any exception swallowed above;
            // bIsImperial then keeps whatever value it had at that point.
            return null;
        }

        /// <summary>
        /// Finds the first Corridor element with the given name anywhere in the resolved library
        /// and reports its units. There is no File.Exists check, so a missing file, a null name or
        /// any other error surfaces as an exception that is caught and turned into null.
        /// </summary>
        public static XmlNode GetCorridorByName(string libPath, string name, ref bool bIsImperial)
        {
            try
            {
                libPath = ValidateTemplateLibraryPath(libPath);

                XmlDocument doc = new XmlDocument();
                doc.Load(libPath);

                XmlNodeList unitList = doc.GetElementsByTagName("InRoads");
                if (unitList != null)
                {
                    bIsImperial = false;
                    foreach (XmlNode node in unitList)
                    {
                        if (node.Attributes.GetNamedItem("linearUnits").Value.Equals("Imperial"))
                        {
                            bIsImperial = true;
                        }
                    }
                }

                return doc.SelectSingleNode("//Corridor[@name=" + ParseXpathString(name) + "]");

            }
            catch (Exception) { }

            return null;
        }

        /// <summary>
        /// Turns text into an XPath string literal. Without an apostrophe it is wrapped in single
        /// quotes, so abc becomes 'abc'; with one it is split on apostrophes and rebuilt with
        /// concat, so O'Brien becomes concat('O',"'",'Brien'). A null input throws on Contains.
        /// </summary>
        private static string ParseXpathString(string input)
        {
            string result = "";
            if (input.Contains("'"))
            {
                foreach (string each in input.Split('\''))
                {
                    // The separator goes between pieces only; after the first piece result is at
                    // least "''", so even an input that starts with an apostrophe gets the
                    // separator before its second piece, giving concat('',"'",'abc') for 'abc.
                    if (result != "")
                    {
                        result += ",\"'\",";
                    }

                    result += "'" + each + "'";
                }

                result = "concat(" + result + ")";
            }
            else
            {
                result = "'" + input + "'";
            }

            return result;
        }

        /// <summary>
        /// Adds an ApplyTemplate corridor along linEnt and, when xmlFragment is given, drops the
        /// template over range and evaluates it at once. A null range means the whole plan length
        /// of the entity, from 0 to Length. The corridor and the model are persisted before any
        /// drop is added; with an empty fragment the corridor is returned without a template drop.
        /// </summary>
        public Corridor CreateLinearTemplate(IObjectTracker objectSpace, GeometricModel model, LinearEntity linEnt, DistanceDefinition range, string name, string xmlFragment, bool isImperialUnits)
        {
            Corridor baseLine = model.AddCorridor(name, linEnt, Corridor.CorridorType.ApplyTemplate, Corridor.CorridorSubType.Corridor);
            baseLine.ApplyTemplateRule.ExteriorArc = 0.1;
            if (range == null)
            {
                range = new DistanceDefinition(DistanceAlongEntry.CreateForUI(0.0), DistanceAlongEntry.CreateForUI(linEnt.PlanGeometry.Length));
            }
            objectSpace.PersistChanges(baseLine);
            objectSpace.PersistChanges(model);
            if (!string.IsNullOrEmpty(xmlFragment))
            {
                // The units flag goes with the fragment so its values are read in the library's
                // unit system.
                Template t = new Template(xmlFragment, isImperialUnits);                
                TemplateDrop tDrop = baseLine.ApplyTemplateRule.AddTemplateDrop(range, t, objectSpace, "dummy desc.");
                // The drop is told to use the current plan space before its target corridor and
                // partial horizontal rule are persisted and the rule is evaluated.
                tDrop.UseCurrentPlanSpace = true;
                objectSpace.PersistChanges(baseLine.ApplyTemplateRule.TargetCorridor);
                objectSpace.PersistChanges(tDrop.PartialHorizontalRule);

                baseLine.ApplyTemplateRule.EvaluateNow(objectSpace);
            }

            return baseLine;
        }

        /// <summary>
        /// Builds offset rules for the horizontal geometry of a template, starting at each origin
        /// point and walking down the parent-child tree one level at a time. Each qualifying point
        /// gets a LinElemToLinElemVariableOffsetRule offsetting its parent's linear entity, and
        /// that rule's target becomes the point's own linear entity for its children. isReflect
        /// flips every offset sign, and isMirror adds a second rule on the opposite side. The rules
        /// are only added to createdRules when it is not null; nothing is persisted here.
        /// </summary>
        public static void ConstructGeometryByTemplate(CivilModel civilModel, PlanSpace space, IObjectTracker objectSpace, LinearEntity2dInPlan intervalBaseline, DistanceDefinition dist, TemplateDefinition template, bool isMirror, bool isReflect, List<IRule> createdRules)
        {
            List<BaseLinElemHorizontalRule> rules = new List<BaseLinElemHorizontalRule>();

            // Nothing is built for a null template or one without origin points, and createdRules
            // is left untouched.
            if (template == null)
            {
                return;
            }
            if (template.GetOriginPoints.Count == 0)
            {
                return;
            }
            // The plan space is set before Initialize, so initialization runs with the plan space
            // of this call.
            template.SetPlanSpace(space);            
            template.Initialize(objectSpace, civilModel);
            // The baseline point takes the interval baseline itself as its geometry and gets no
            // offset rule of its own.
            TemplatePoint tRegen = template.GetBaseLinePoint;
            OffsetDefinition offset = new OffsetDefinition(new OffsetEntry(0.0));

            LinElemToLinElemVariableOffsetRule rule = null;

            //Create base line rule
            template.SetNextFeature(tRegen.Name, tRegen.FeatureName);
            tRegen.SetLinearEntity2d(intervalBaseline);
            bool stop = false;

            //Create the regular parent children method
            foreach (TemplatePoint origin in template.GetOriginPoints)
            {
                // Each origin starts its own walk: children holds the current level's points and
                // prev collects the points given a rule on this pass.
                int level = 0;
                List<TemplatePoint> prev = new List<TemplatePoint>();
                List<TemplatePoint> children = new List<TemplatePoint>();
                origin.SetLinearEntity2d(intervalBaseline);
                 
                while (!stop)
                {
                    // The origin is handled once at level 0; any origin other than the baseline
                    // point is offset from the baseline by its own horizontal offset.
                    if (level == 0)
                    {
                        children.Add(origin);
                        if (origin != tRegen)
                        {
                            // Reflection negates the offset, so an origin at 3.5 is placed at
                            // -3.5.
                            double distance = origin.GetHorizontalOffset;

                            if (isReflect)
                            {
                                distance *= -1.0;
                            }
                            offset = new OffsetDefinition(new OffsetEntry(distance));
                            if (origin.Geometry == null) continue;
                            template.SetNextFeature(origin.Name, origin.FeatureName);
                            // The range is rebuilt from deep copies of the start and end entries,
                            // so no two rules share the same DistanceAlongEntry objects.
                            rule = new LinElemToLinElemVariableOffsetRule(civilModel, origin.Geometry, offset, new DistanceDefinition(dist.StartDistanceMethod, dist.StartDistance.DeepCopy() as DistanceAlongEntry, dist.EndDistanceMethod, dist.EndDistance.DeepCopy() as DistanceAlongEntry), template);
                            rule.SetTag(Corridor.TAG_CorridorOffset);
                            // From here on the origin stands for the rule's target line, so its
                            // children are offset from that line and not from the baseline.
                            origin.SetLinearEntity2d(rule.TargetLinearEntity);
                            if (origin.IsHorizontalStyleConstraint)
                            {
                                template.AddStyleReference(rule.TargetLinearEntity);
                            }
                            rules.Add(rule);
                        }
                        level++;
                    }

                    // Each parent's children are fetched by name; only points offset from it by a
                    // nonzero horizontal distance get a rule.
                    foreach (TemplatePoint parent in children)
                    {
                        TemplatePoint[] childrenPoints = template.GetChildren(parent.Name).ToArray();
                        foreach (TemplatePoint t in childrenPoints)
                        {
                            double distance = t.GetHorizontalOffset;

                            // A child qualifies when its offset is nonzero, exactly one of its
                            // constraints is horizontal, its feature is one that creates geometry,
                            // and its parent already has a linear entity. Points that fail are not
                            // added to prev, so their own children are not reached through them.
                            if (distance != 0 && t.IsOneConstraintHorizontal && template.IsTemplatePointFeatureToCreateGeometry(t) && (parent.Geometry != null))
                            {
                                if (isReflect)
                                {
                                    distance *= -1.0;
                                }
                                offset = new OffsetDefinition(new OffsetEntry(distance));
                                TemplatePoint parentPoint = template.GetHorizontalParentPoint(t.Name);
                                template.SetNextFeature(t.Name, t.FeatureName);
                                // A child of a point lying on the baseline uses the requested
                                // distance range; otherwise the rule spans the parent's whole
                                // element, from 0 to its plan length.
                                if (parent.Geometry.Equals(intervalBaseline))
                                {
                                    rule = new LinElemToLinElemVariableOffsetRule(civilModel, parent.Geometry, offset, new DistanceDefinition(dist.StartDistanceMethod, dist.StartDistance.DeepCopy() as DistanceAlongEntry, dist.EndDistanceMethod, dist.EndDistance.DeepCopy() as DistanceAlongEntry), template);
                                }
                                else
                                {
                                    DistanceDefinition distDef = new DistanceDefinition(DistanceDefinitionMethod.EntireElement, new DistanceAlongEntry(0.0), DistanceDefinitionMethod.EntireElement, new DistanceAlongEntry(parent.Geometry.PlanGeometry.Length));
                                    rule = new LinElemToLinElemVariableOffsetRule(civilModel, parent.Geometry, offset, distDef, template);
                                }
                                rule.SetTag(Corridor.TAG_CorridorOffset);
                                t.SetLinearEntity2d(rule.TargetLinearEntity);
                                // The new line takes the object settings of the point's style.
                                rule.TargetLinearEntity.ObjectSettings = template.GetTemplatePointObjectSettings(t.StyleName);
                                if (t.IsHorizontalStyleConstraint)
                                {
                                    template.AddStyleReference(rule.TargetLinearEntity);
                                }
                                rules.Add(rule);
                                // The child joins the next level whether or not a mirrored rule
                                // follows.
                                prev.Add(t);
                                // The mirror rule uses the negated distance from the same parent;
                                // the child's linear entity is then set to the mirrored target, so
                                // that point's own children are offset from the mirrored line.
                                if (isMirror)
                                {
                                    distance *= -1.0;
                                    offset = new OffsetDefinition(new OffsetEntry(distance));
                                    parentPoint = template.GetHorizontalParentPoint(t.Name);
                                    template.SetNextFeature(t.Name, t.FeatureName);
                                    if (parent.Geometry.Equals(intervalBaseline))
                                    {
                                        rule = new LinElemToLinElemVariableOffsetRule(civilModel, parent.Geometry, offset, new DistanceDefinition(dist.StartDistanceMethod, dist.StartDistance.DeepCopy() as DistanceAlongEntry, dist.EndDistanceMethod, dist.EndDistance.DeepCopy() as DistanceAlongEntry), template);
                                    }
                                    else
                                    {
                                        DistanceDefinition distDef = new DistanceDefinition(DistanceDefinitionMethod.EntireElement, new DistanceAlongEntry(0.0), DistanceDefinitionMethod.EntireElement, new DistanceAlongEntry(parent.Geometry.PlanGeometry.Length));
                                        rule = new LinElemToLinElemVariableOffsetRule(civilModel, parent.Geometry, offset, distDef, template);
                                    }
                                    rule.SetTag(Corridor.TAG_CorridorOffset);
                                    t.SetLinearEntity2d(rule.TargetLinearEntity);
                                    rule.TargetLinearEntity.ObjectSettings = template.GetTemplatePointObjectSettings(t.StyleName);
                                    if (t.IsHorizontalStyleConstraint)
                                    {
                                        template.AddStyleReference(rule.TargetLinearEntity);
                                    }
                                    rules.Add(rule);
                                }
                                // level grows by one for the origin and one for each child given a
                                // rule.
                                level++;
                            }
                        }
                    }

                    // The points given rules on this pass become the parents of the next pass.
                    children = prev;
                    prev = new List<TemplatePoint>();
                    // The walk ends when level reaches the number of template points or a pass
                    // produced no new points, whichever happens first.
                    if (level >= template.TemplatePoints.Count || children.Count == 0)
                    {
                        break;
                    }
                }
            }

            // Rules are handed out only after every origin is processed; with a null list they are
            // built but not returned.
            foreach (IRule rule2 in rules)
            {
                if (createdRules != null)
                {
                    createdRules.Add(rule2);
                }
            }
        }

        /// <summary>
        /// Parses the fragment and returns the names of all Point elements at any depth, in
        /// document order and including duplicates. Points with an empty or missing name are
        /// skipped. With onlyGetSuperelevationPoints set, a point is kept only when its
        /// superelevationFlag parses to a nonzero integer, so a missing flag counts as 0 and is
        /// excluded.
        /// </summary>
        public static ICollection GetTemplatePointNames(string fragment, bool onlyGetSuperelevationPoints)
        {
            IList list = new ArrayList();
            if (!String.IsNullOrEmpty(fragment))
            {
                XmlDocument doc = new XmlDocument();
                doc.LoadXml(fragment);

                foreach (XmlNode node in doc.GetElementsByTagName(TXT_TemplatePoint))
                {
                    XmlElement xEle = node as XmlElement;
                    if (xEle != null)
                    {
                        int supereleveationFlag = 0;
                        // The flag is read only when filtering; a non-numeric flag makes
                        // Convert.ToInt32 throw.
                        if (onlyGetSuperelevationPoints)
                        {
                            string superStr = xEle.GetAttribute("superelevationFlag");
                            if (superStr.Length > 0)
                            {
                                supereleveationFlag = Convert.ToInt32(superStr);
                            }
                        }

                        string name = xEle.GetAttribute("name");
                        if (name.Length > 0)
                        {
                            if (!onlyGetSuperelevationPoints || supereleveationFlag != 0)
                            {
                                list.Add(name);
                            }
                        }
                    }
                }
            }

            return list;
        }

        /// <summary>
        /// True when any Point element in the fragment has exactly this name; an empty fragment
        /// gives false, and an empty pointName never matches because empty names are skipped.
        /// </summary>
        public static bool ContainsPoint(string fragment, string pointName)
        {
            if (!String.IsNullOrEmpty(fragment))
            {
                XmlDocument doc = new XmlDocument();
                doc.LoadXml(fragment);

                foreach (XmlNode node in doc.GetElementsByTagName(TXT_TemplatePoint))
                {
                    XmlElement xEle = node as XmlElement;
                    if (xEle != null)
                    {
                        string name = xEle.GetAttribute("name");
                        if (!string.IsNullOrEmpty(name) && pointName == name)
                        {
                            return true;
                        }
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Returns the style attribute of the first Point with this name, or an empty string when
        /// there is no such point or it has no style.
        /// </summary>
        internal static string GetPointStyle(string fragment, string pointName)
        {
            if (!String.IsNullOrEmpty(fragment))
            {
                XmlDocument doc = new XmlDocument();
                doc.LoadXml(fragment);

                foreach (XmlNode node in doc.GetElementsByTagName(TXT_TemplatePoint))
                {
                    XmlElement xEle = node as XmlElement;
                    if (xEle != null)
                    {
                        string name = xEle.GetAttribute("name");
                        if (!string.IsNullOrEmpty(name) && pointName == name)
                        {
                            return xEle.GetAttribute("style");
                        }
                    }
                }
            }

            return string.Empty;
        }

        /// <summary>
        /// Reads the x and y attributes of the first named Point that has both, as stored in the
        /// fragment, without unit conversion. A same-named point that lacks one of them is passed
        /// over and the search continues, though x may already have been overwritten by it. Returns
        /// false, leaving y and possibly x unchanged, when no point has both.
        /// </summary>
        public static bool GetPointCoordinates(string fragment, string pointName, ref double x, ref double y)
        {
            // ConvertToDouble below relies on the current delimiter, so it is refreshed first.
            SetDelimitor();
            if (!string.IsNullOrEmpty(fragment))
            {
                XmlDocument doc = new XmlDocument();
                doc.LoadXml(fragment);

                foreach (XmlNode node in doc.GetElementsByTagName(TXT_TemplatePoint))
                {
                    XmlElement xEle = node as XmlElement;
                    if (xEle != null)
                    {
                        string name = xEle.GetAttribute("name");
                        if (!string.IsNullOrEmpty(name) && pointName == name)
                        {
                            bool foundX = false;
                            string tempValue = xEle.GetAttribute("x");
                            if (tempValue.Length > 0)
                            {
                                x = ConvertToDouble(tempValue);
                                foundX = true;
                            }
                            bool foundY = false;
                            string tempValue1 = xEle.GetAttribute("y");
                            if (tempValue1.Length > 0)
                            {
                                y = ConvertToDouble(tempValue1);
                                foundY = true;
                            }
                            if (foundX && foundY)
                            {
                                return true;
                            }
                        }
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Counts the Point elements whose ohlType attribute parses as an integer equal to ohlType.
        /// Only Points elements directly under the fragment's root element are searched, so a
        /// fragment from GetTemplateXml works; points without the attribute, or with non-numeric
        /// values, are not counted.
        /// </summary>
        public static int GetOHLTypePointNumber(string templateXmlFragment, int ohlType)
        {
            int pointsUsingOHLType = 0;

			XmlDocument doc = new XmlDocument();
			doc.LoadXml(templateXmlFragment);

			// The document's children include the root element and any declaration or comment;
			// SelectNodes on the latter finds no Points element.
			foreach (XmlNode node in doc.ChildNodes)
			{
				XmlNodeList templatePointsNodes = node.SelectNodes(TXT_TemplatePoints);
				if (templatePointsNodes != null)
				{
					foreach (XmlNode templatePointsNode in templatePointsNodes)
					{
						foreach (XmlNode templatePointNode in templatePointsNode.ChildNodes)
						{
                            int candidateOHLType;
							// Attributes is null for child nodes that are not elements, such as
							// comments, and the null-conditional turns that into a failed
							// TryParse.
							if ((int.TryParse(templatePointNode.Attributes?["ohlType"]?.Value, out candidateOHLType)) && candidateOHLType.Equals(ohlType))
                            {                                
                                pointsUsingOHLType++;
                            }
						}
					}
				}
			}

			return pointsUsingOHLType;
		}

		/// <summary>
		/// Returns the featureName of the first Point with this name anywhere under a Points
		/// element. When the point is missing or has an empty feature name the point name itself is
		/// returned; an empty fragment or point name gives an empty string.
		/// </summary>
		internal static string GetFeatureName(string fragment, string pointName)
        {
            if (!string.IsNullOrEmpty(fragment) && !string.IsNullOrEmpty(pointName))
            {
                XmlDocument doc = new XmlDocument();
                doc.LoadXml(fragment);
                // The name is quoted through ParseXpathString, so a point name with an apostrophe
                // still forms a valid expression.
                XmlNode node = doc.SelectSingleNode("//Points//Point[@name=" + ParseXpathString(pointName) + "]");
                if (node != null)
                {
                    string name = (node as XmlElement).GetAttribute("featureName");
                    if (!string.IsNullOrEmpty(name))
                    {
                        return name;
                    }
                }
                
                return pointName;
            }

            return string.Empty;
        }

		/// <summary>
		/// Same lookup and fallbacks as the fragment overload, but against an already loaded
		/// document, so repeated calls avoid reparsing the XML.
		/// </summary>
		internal static string GetFeatureName(XmlDocument doc, string pointName)
		{
            if (doc != null && !string.IsNullOrEmpty(pointName))
			{
				XmlNode node = doc.SelectSingleNode("//Points//Point[@name=" + ParseXpathString(pointName) + "]");
				if (node != null)
				{
					string name = (node as XmlElement).GetAttribute("featureName");
					if (!string.IsNullOrEmpty(name))
					{
						return name;
					}
				}

				return pointName;
			}

			return string.Empty;
		}

		/// <summary>
		/// Same fallbacks using a prepared name-to-feature map: a known name with a nonempty
		/// feature returns the feature, anything else with a nonempty point name returns the point
		/// name.
		/// </summary>
		internal static string GetFeatureName(Dictionary<string, string> nameFeats, string pointName)
		{
			if (nameFeats != null && !string.IsNullOrEmpty(pointName))
			{
				if (nameFeats.ContainsKey(pointName))
				{
					string name = nameFeats[pointName];
					if (!string.IsNullOrEmpty(name))
					{
						return name;
					}
				}

				return pointName;
			}

			return string.Empty;
		}
		/// <summary>
		/// Builds a point name to feature name map from the Point children of Points elements
		/// directly under the document's root element; the result has the shape the dictionary
		/// overload of GetFeatureName reads. Both attributes must be present on each child,
		/// otherwise reading Value throws.
		/// </summary>
		internal static Dictionary<string, string> GetPointNameFeatureNameList(XmlDocument doc)
		{
			Dictionary<string, string> result = new Dictionary<string, string>();
            foreach (XmlNode node in doc.ChildNodes)
			{
				XmlNodeList templatePointsNodes = node.SelectNodes(TXT_TemplatePoints);
				if (templatePointsNodes != null)
				{
					foreach (XmlNode templatePointsNode in templatePointsNodes)
					{
						foreach (XmlNode templatePointNode in templatePointsNode.ChildNodes)
						{
							if (templatePointNode.Attributes["name"].Value != null && templatePointNode.Attributes["featureName"].Value != null)
							{
                                string name = templatePointNode.Attributes["name"].Value;
                                string featureName = templatePointNode.Attributes["featureName"].Value;
								// On duplicate point names the first one in document order is
								// kept.
								if (!result.ContainsKey(name))
								{
									result.Add(name, featureName);
								}
							}
						}
					}
				}
			}

			return result;
		}


		#endregion

		#region convert to double
		/// <summary>
		/// Formatting 1.23 with two decimals in the current culture gives "1.23" or "1,23", and the
		/// character at index 1 is that culture's decimal separator.
		/// </summary>
		public static void SetDelimitor()
        {
            m_delimitor = (1.23).ToString("F2").Substring(1, 1);
        }

        /// <summary>
        /// Parses text written with "." as the decimal separator in the current culture. With a ","
        /// culture, "2.5" becomes "2,5" and parses as 2.5; with a "." culture the text is
        /// unchanged. Unparseable text returns 0.0 without an error, and a null string throws.
        /// </summary>
        public static double ConvertToDouble(string original)
        {
            double result;
            if (double.TryParse(original.Replace(".", m_delimitor), out result))
            {
                return result;
            }
            return 0.0;
        }
        #endregion

        #region TemplateLists
        /// <summary>
        /// Holds, for one library file, the template paths already found (Valid) and already
        /// confirmed absent (Invalid), filled only by TemplateIsInLibrary.
        /// </summary>
        private class TemplateLists
        {
            private IList<string> m_valid = new List<string>();
            private IList<string> m_invalid = new List<string>();

            public TemplateLists()
            {
            }

            public IList<string> Valid
            {
                get
                {
                    return m_valid;
                }
            }

            public IList<string> Invalid
            {
                get
                {
                    return m_invalid;
                }
            }
        }
        #endregion
    }
}
