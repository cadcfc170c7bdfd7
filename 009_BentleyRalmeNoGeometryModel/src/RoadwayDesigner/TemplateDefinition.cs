/*
 * Holds a roadway template as lists of TemplatePoints and component definitions, and derives from
 * them the origin points and the chains of points hung off each origin by horizontal constraints.
 * Whether a point counts as an origin can depend on object settings looked up through the civil
 * model, so Initialize is needed for style-based origins to count. As an ILinearEntity2dFactory it
 * creates one named plan geometry per feature. SetNextFeature sets the name and feature settings
 * and clears the cache; CreateLinearEntity2d then builds the entity once and returns the cached
 * one afterwards. Compute round-trips the template through upgraded XML and copies recomputed
 * point values back by name.
 */
using System;
using System.Collections.Generic;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.ContentManagementModel;
using Bentley.RalmeNo.LinearGeometry;



namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner
{
    public class TemplateDefinition : ILinearEntity2dFactory
    {
        #region Private Members

        private PlanSpace m_planSpace;
        private Corridor m_corridor;
        private IObjectTracker m_objectSpace;
        private CivilModel m_civilModel;
        /// <summary>
        /// When set, CreateLinearEntity2d no longer builds geometry and only returns whatever is
        /// cached in m_targetGeometry.
        /// </summary>
        private TemplateDrop m_templateDrop;
        /// <summary>
        /// Geometry built for the current feature; SetNextFeature clears it so that the next
        /// factory call builds a new entity.
        /// </summary>
        private LinearEntity2d m_targetGeometry;
        private DefaultFeatureFactory m_featureFactory;
        private string m_templateName;
        private string m_name;
        private List<TemplatePoint> m_templatePoints = new List<TemplatePoint>();
        private List<TemplateComponentDefinition> m_templateComponentDefinition = new List<TemplateComponentDefinition>();
        private BaseCorridorRule m_baseCorridorRule;
        #endregion

        /// <summary>
        /// Until this runs, GetTemplatePointObjectSettings returns null for every name, so only
        /// points with children qualify as origin points.
        /// </summary>
        internal void Initialize(IObjectTracker objectSpace, CivilModel civilModel)
        {
            m_objectSpace = objectSpace;
            m_civilModel = civilModel;
        }

        public TemplateDefinition(string name)
        {
            m_templateName = name;
        }

        internal void SetBaseCorridorRule(BaseCorridorRule baseRule)
        {
            m_baseCorridorRule = baseRule;
        }

        internal void SetTargetLinearElement( LinearEntity2d element)
        {
            m_targetGeometry = element;
        }

        internal void SetCorridor( Corridor corridor)
        {
            m_corridor = corridor;
        }
        internal void SetTemplateDrop(TemplateDrop templateDrop)
        {
            m_templateDrop = templateDrop;
        }

        internal void SetPlanSpace( PlanSpace space)
        {
            m_planSpace = space;
        }

        /// <summary>
        /// Returns true only when object settings exist for the point's style, so origin points
        /// qualify through HasChildren or through their settings.
        /// </summary>
        public bool IsTemplatePointFeatureToCreateGeometry(TemplatePoint point)
        {
            ObjectSettings styleSetting = GetTemplatePointObjectSettings(point.StyleName);
            if (styleSetting == null)
            {
                return false;
            }
            return true;
         }

        /// <summary>
        /// Returns null both when the name is not found in the civil model's content settings and
        /// when Initialize has not supplied a civil model.
        /// </summary>
        public ObjectSettings GetTemplatePointObjectSettings(string featureName)
        {
            ObjectSettings setting;
            if (m_civilModel != null)
                if (ContentManagementModel.ContentManagementModel.TryGetObjectSettingsByName(m_objectSpace, m_civilModel, featureName, out setting))
                    return setting;
            return null;
        }

        /// <summary>
        /// Largest X over all points. With no points, the starting value -100000000 is returned
        /// unchanged; X values of -2, 5 and 3.5 give 5.
        /// </summary>
        public double MaxOffset
        {
            get
            {
                double maxX = -100000000;
                foreach (TemplatePoint p in m_templatePoints)
                {
                    if (p.X > maxX)
                        maxX = p.X;
                }
                return maxX;
            }
        }

        /// <summary>
        /// With no points this returns the starting value 100000000.
        /// </summary>
        public double MinOffset
        {
            get
            {
                double minX = 100000000;
                foreach (TemplatePoint p in m_templatePoints)
                {
                    if (p.X < minX)
                        minX = p.X;
                }
                return minX;
            }
        }

        public List<TemplatePoint> TemplatePoints
        {
            get { return m_templatePoints; }
        }

        /// <summary>
        /// Returns the first component whose name equals the argument by ordinal, case-sensitive
        /// comparison, or null when none matches.
        /// </summary>
        public TemplateComponentDefinition GetComponentByName(String name)
        {
            foreach (TemplateComponentDefinition tcd in m_templateComponentDefinition)
            {
                if (tcd.ComponentName.Equals(name))
                    return tcd;
            }
            return null;
        }

        public TemplatePoint GetPointByName(String name)
        {
            foreach (TemplatePoint tp in m_templatePoints)
            {
                if (tp.Name.Equals(name))
                    return tp;
            }
            return null;
        }

        public List<TemplateComponentDefinition> TemplateComponentDefinitions
        {
            get { return m_templateComponentDefinition; }
        }

        public void AddComponentDefinition(TemplateComponentDefinition comp)
        {
            m_templateComponentDefinition.Add(comp);
        }

        /// <summary>
        /// Requires an offset of exactly 0.0 with no tolerance, so an origin at 0.0001 does not
        /// qualify.
        /// </summary>
        public bool IsBaseLineOriginPntFeature
        {
            get
            {
                List<TemplatePoint> originPoints = GetOriginPoints;

                foreach (TemplatePoint originPoint in originPoints)
                {
                    double dx = originPoint.GetHorizontalOffset;
                    if (dx == 0.0)
                        return true; 

                }
                return false;
            }
        }

        /// <summary>
        /// Prefers the first origin point with an offset of exactly zero. Otherwise it takes the
        /// origin with the smallest absolute offset, keeping the first on ties, so offsets -3.5,
        /// 2.0 and -2.0 return the 2.0 point. Returns null when there are no origin points or every
        /// absolute offset is 100000 or more.
        /// </summary>
        public TemplatePoint GetBaseLinePoint
        {
            get
            {
                List<TemplatePoint> originPoints = GetOriginPoints;

                foreach (TemplatePoint originPoint in originPoints)
                {
                    double dx = originPoint.GetHorizontalOffset;
                    if (dx == 0.0)
                        return originPoint;

                }
                double minOuter = 100000.0;
                TemplatePoint pointFound = null;
                foreach (TemplatePoint originPoint in originPoints)
                {
                    if (Math.Abs(originPoint.GetHorizontalOffset) < minOuter)
                    {
                        minOuter = Math.Abs(originPoint.GetHorizontalOffset);
                        pointFound = originPoint;
                    }

                }
                return pointFound;
            }
        }

        /// <summary>
        /// Appends to the caller's list depth-first. A point is added when its horizontal parent is
        /// parentName, it has both a horizontal and a vertical constraint, and its horizontal
        /// offset is exactly zero. Its own children are then collected before the next sibling, so
        /// a chain A to B to C fills the list with B, then C.
        /// </summary>
        public void GetChildPoints(String parentName, List<TemplatePoint> list)
        {
            foreach (TemplatePoint tp in m_templatePoints)
            {
                if (string.IsNullOrEmpty(tp.GetHorizontalParent))
                    continue;

                if ((tp.GetHorizontalParent.Equals(parentName)) && (tp.IsOneConstraintHorizontal) && (tp.IsOneConstraintVertical) && (tp.GetHorizontalOffset == 0.0))
                {
                    list.Add(tp);
                    GetChildPoints(tp.Name, list);
                }
            }
            return;
        }

        /// <summary>
        /// Unconstrained points that have at least one horizontal child or whose style has object
        /// settings; a new list is built on every access.
        /// </summary>
        public List<TemplatePoint> GetOriginPoints
        {
            get
            {
                List<TemplatePoint> originDepthPoints = new List<TemplatePoint>();
                foreach (TemplatePoint tp in m_templatePoints)
                {
                    if ((tp.Constraint1.IsNone) && (tp.Constraint2.IsNone))
                    {
                        if (HasChildren(tp.Name) || IsTemplatePointFeatureToCreateGeometry(tp))
                            originDepthPoints.Add(tp);
                    }
                }
                return originDepthPoints;
            }
        }

        /// <summary>
        /// Returns the geometry of the first point whose horizontal parent is myName, so the result
        /// comes from a child of myName rather than from myName itself. Returns null when no point
        /// names it as parent or that point has no geometry yet.
        /// </summary>
        public LinearEntity2d GetParentGeometry(String myName)
        {
            foreach( TemplatePoint p in m_templatePoints)
            {
                if (string.IsNullOrEmpty(p.GetHorizontalParent))
                    continue;
                if (p.GetHorizontalParent == myName)
                    return p.Geometry;
            }
            return null;
        }

        public bool HasChildren(String myName)
        {
            if (GetChildren(myName).Count > 0)
                return true;
            return false;
        }

        /// <summary>
        /// Unlike GetChildPoints, this collects every point horizontally constrained to myName, one
        /// level deep, regardless of offset or vertical constraint.
        /// </summary>
        public List<TemplatePoint> GetChildren(String myName)
        {
            List<TemplatePoint> list = new List<TemplatePoint>();
            foreach (TemplatePoint p in m_templatePoints)
            {
                if (string.IsNullOrEmpty(p.GetHorizontalParent))
                    continue;
                if (p.GetHorizontalParent == myName)
                    list.Add(p);
            }
            return list;
        }

        /// <summary>
        /// Returns the first point whose horizontal parent equals myName. The comparison uses
        /// string.Equals, so null matches a null parent name, and an empty string matches points
        /// with no horizontal constraint, whose parent reads as "".
        /// </summary>
        public TemplatePoint GetHorizontalParentPoint(String myName)
        {
            foreach (TemplatePoint p in m_templatePoints)
            {
                if (string.Equals(p.GetHorizontalParent, myName))
                    return p;

            }
            return null;
        }

        /// <summary>
        /// Supplies the base name and a new feature factory for the next CreateLinearEntity2d call.
        /// The factory's settings are null if the feature is unknown or the model is not
        /// initialized.
        /// </summary>
        public void SetNextFeature(string name, string featureName)
        {
            m_targetGeometry = null;
            m_name = name;
            m_featureFactory = new DefaultFeatureFactory();
            m_featureFactory.ObjectSettings = GetTemplatePointObjectSettings( featureName);
        }

        /// <summary>
        /// Does nothing when no base corridor rule has been set.
        /// </summary>
        public void AddStyleReference(LinearEntity2d entity)
        {
           if (m_baseCorridorRule != null)
               m_baseCorridorRule.AddExternalReference(entity);        
        }

        public String Name
        {
            get
            {
                return m_templateName;
            }
            set
            {
                m_templateName = value;
            }
        }

        /// <summary>
        /// Produces one list per origin point that has at least one qualifying child, so the outer
        /// list can be shorter than GetOriginPoints.
        /// </summary>
        public List<List<TemplatePoint>> GetOriginDepths()
        {
            List<List<TemplatePoint>> depths = new List<List<TemplatePoint>>();

            List<TemplatePoint> originDepthPoints = GetOriginPoints;

            foreach (TemplatePoint oDepth in originDepthPoints)
            {
                List<TemplatePoint> depth = new List<TemplatePoint>();
                GetChildPoints(oDepth.Name, depth);
                if (depth.Count > 0)
                    depths.Add(depth);
            }
            return depths;
        }

        public bool IsValidDepthTemplate
        {
            get
            {
                return GetOriginDepths().Count > 0;
            }
        }

        public string LastRevisedBy
        {
            get;
            set;
        }

        public bool IsTunnelTemplate
        {
            get;
            set;
        }

        public string PropertiesLink
        {
            get;
            set;
        }

        public double TranslationDY
        {
            get;
            set;
        }
        public double TranslationDX
        {
            get;
            set;
        }
        public string Oid
        {
            get;
            set;
        }
        public string Description
        {
            get;
            set;
        }

        public string DragPoint
        {
            get;
            set;
        }

        /// <summary>
        /// Serializes this template to upgraded XML, reloads it as a separate definition, and
        /// copies X, Y and the computed flags back onto same-named points here. Copying happens
        /// even when the result is false. Returns true only when the match count equals both point
        /// counts; for example, 5 points here against 6 reloaded copies 5 values and returns false.
        /// </summary>
        public bool Compute( bool isImperialUnits = false)
        {
            TemplateDefinition def = LoadXml(this.GetXml(isImperialUnits), isImperialUnits);

            if (def == null)
                return false;

            int cnt = 0;
            foreach (TemplatePoint myPoint in this.TemplatePoints)
            {
                TemplatePoint point = def.GetPointByName(myPoint.Name);
                if (point != null)
                {
                    myPoint.Copy(point);
                    cnt++;
                }
            }

            if ((cnt == def.TemplatePoints.Count) && (cnt == this.TemplatePoints.Count))
                return true;
            return false;
        }

        LinearEntity2d ILinearEntity2dFactory.CreateLinearEntity2d(LinearElement linearElement)
        {
            // Takes the plan space from the corridor's geometric space when SetPlanSpace was not
            // called, which relies on SetCorridor having been called.
            if (m_planSpace == null)
            {
                GeometricSpace space = m_corridor.GeometricSpaceHolder.ObjectReference as GeometricSpace;
                m_planSpace = space.GeometricModel.PlanSpace;
            }
            
            // Builds at most one entity per feature. Later calls return the cached entity, and
            // when a template drop is set nothing is built and the cached value, possibly null, is
            // returned.
            if ((m_targetGeometry == null) && (m_templateDrop==null))
            {
                // Asks the model for a free name based on m_name, so features sharing a base name
                // get distinct entity names.
                String candName = m_planSpace.GeometricModel.LinearEntityNameSet.GetNextAvailableName(m_name, null);
                m_targetGeometry = m_planSpace.GetFeaturizedLinearEntity2dInPlanFactory(candName, m_featureFactory).CreateLinearEntity2d(linearElement);
            }
            return m_targetGeometry;
        }
        public string GetXml(bool isImperialUnits = false)
        {
            return GetXml(isImperialUnits, false);
        }

        public string GetXml(bool isImperialUnits = false,  bool bTemplateIsOHLStructure=false)
        {

            string outerxml = TemplateHelpers.SetTemplateDefinitionToXml( new System.Xml.XmlDocument(), this, isImperialUnits, false).OuterXml;
            return Civil.RoadwayDesigner.RDManager.Instance.UpgradeTemplate(outerxml, isImperialUnits, false, bTemplateIsOHLStructure);
        }

        /// <summary>
        /// Parses the whole string as one XML document and converts its root element; malformed
        /// text makes XmlDocument.LoadXml throw.
        /// </summary>
        public static TemplateDefinition LoadXml(string xmlFragment, bool isImperialUnits = false)
        {
            System.Xml.XmlDocument doc = new System.Xml.XmlDocument();
            doc.LoadXml(xmlFragment);
            return TemplateHelpers.GetTemplateDefinitionFromXML( doc.DocumentElement, isImperialUnits);
        }
    }
}
