/*
 * Describes the parts of a roadway template component: vertices that each wrap a TemplatePoint
 * with a fillet tangent length and an optional arc point, plus a holder for end-condition target
 * settings. TemplateComponentDefinition owns a list of VertexDefinition objects. Callers fill that
 * list directly, and the component answers point-membership and arc questions by scanning it. An
 * EndConditionTargetDefinition is attached to a component through its EndConditionTarget property.
 * The component's kind is decided by exact comparison of its type string.
 */
using System;
using System.Collections.Generic;
using Bentley.RalmeNo.Geometry;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner
{
    /// <summary>
    /// Pairs a template point with a fillet tangent length and, optionally, an arc point. Both
    /// points are held by reference, so the names reported below follow later renames of those
    /// points.
    /// </summary>
    public class VertexDefinition
    {
        private double m_filletTangentLength;
        private TemplatePoint m_point;
        private TemplatePoint m_arcPoint;

        /// <summary>
        /// Leaves the arc point null, so HasArcPoint stays false until ArcPoint is assigned.
        /// </summary>
        public VertexDefinition(TemplatePoint point, double tangentLength)
        {
            m_point = point;
            m_filletTangentLength = tangentLength;
            m_arcPoint = null;
        }

        public VertexDefinition(TemplatePoint point, double tangentLength, TemplatePoint arcPoint)
        {
            m_point = point;
            m_filletTangentLength = tangentLength;
            m_arcPoint = arcPoint;
        }

        public bool HasArcPoint()
        {
            if (m_arcPoint == null)
                return false;
            return true;

        }

        public TemplatePoint ArcPoint
        {
            get { return m_arcPoint; }
            set { m_arcPoint = value; }
        }
        public TemplatePoint VertexPoint
        {
            get { return m_point; }
            set { m_point = value; }
        }
        public double  FilletLength
        {
            get { return m_filletTangentLength; }
            set { m_filletTangentLength = value; }
        }
        /// <summary>
        /// Read from the referenced point on each access rather than stored here.
        /// </summary>
        public String VertexName
        {
            get { return m_point.Name; }
        }

        /// <summary>
        /// Null when there is no arc point, which lets a null name match arc-less vertices in
        /// IsPointNameIn.
        /// </summary>
        public String ArcPointName
        {
            get
            {
                if (m_arcPoint != null)
                    return m_arcPoint.Name;
                return null;
            }
        }
    }

    /// <summary>
    /// Holds end-condition target settings as plain values; nothing here validates or combines
    /// them.
    /// </summary>
    public class EndConditionTargetDefinition
    {
        /// <summary>
        /// Assigns every field except ParentName and DatumPointName. The field initializers for
        /// priority, target type and datum type are therefore always overwritten, and a null
        /// targetType or datumType passed here replaces the "Surface" and "None" defaults.
        /// </summary>
        public EndConditionTargetDefinition(String targetName, double horzOffset, double vertOffset, int maximumBenchSteps, double benchDatum, double benchStep, double slopeRoundingLength, int priority, string targetType, bool useBenching, string datumType)
        {
            m_targetName = targetName;
            m_horzOffset = horzOffset;
            m_vertOffset = vertOffset;
            m_maximumBenchingSteps = maximumBenchSteps;
            m_benchDatum = benchDatum;
            m_benchStep = benchStep;
            m_slopeRoundingLength = slopeRoundingLength;
            m_priority = priority;
            m_targetType = targetType;
            m_useBenching = useBenching;
            m_datumType = datumType;
        }

        public string TargetName
        {
            get
            {
                return m_targetName;
            }
            set
            {
                m_targetName = value;
            }
        }

        public string ParentName
        {
            get
            {
                return m_parentName;
            }
            set
            {
                m_parentName = value;
            }
        }

        public string DatumPointName
        {
            get
            {
                return m_datumPointName;
            }
            set
            {
                m_datumPointName = value;
            }
        }

        public double HorizontalOffset
        {
            get
            {
                return m_horzOffset;
            }
            set
            {
                m_horzOffset = value;
            }
        }

        public double VerticalOffset
        {
            get
            {
                return m_vertOffset;
            }
            set
            {
                m_vertOffset = value;
            }
        }

        public double BenchDatum
        {
            get
            {
                return m_benchDatum;
            }
            set
            {
                m_benchDatum = value;
            }
        }

        public double BenchStep
        {
            get
            {
                return m_benchStep;
            }
            set
            {
                m_benchStep = value;
            }
        }

        public double SlopeRoundingLength
        {
            get
            {
                return m_slopeRoundingLength;
            }
            set
            {
                m_slopeRoundingLength = value;
            }
        }


        public int MaximumBenchingSteps
        {
            get
            {
                return m_maximumBenchingSteps;
            }
            set
            {
                m_maximumBenchingSteps = value;
            }
        }

        public int Priority
        {
            get
            {
                return m_priority;
            }
            set
            {
                m_priority = value;
            }
        }

        public string TargetType
        {
            get
            {
                return m_targetType;
            }
            set
            {
                m_targetType = value;
            }
        }

        public bool UseBenching
        {
            get
            {
                return m_useBenching;
            }
            set
            {
                m_useBenching = value;
            }
        }

        public string DatumType
        {
            get
            {
                return m_datumType;
            }
            set
            {
                m_datumType = value;
            }
        }

        #region Private Members
        /// <summary>
        /// ParentName and DatumPointName are not constructor arguments, so they read as
        /// String.Empty until set.
        /// </summary>
        private String m_targetName = String.Empty;
        private String m_parentName = String.Empty;
        private String m_datumPointName = String.Empty;
        private double m_horzOffset;
        private double m_vertOffset;
        private double m_benchDatum;
        private double m_benchStep;
        private double m_slopeRoundingLength;
        private int m_maximumBenchingSteps;
        private int m_priority = 1;
        private string m_targetType = "Surface";
        private bool m_useBenching;
        private string m_datumType = "None";

        #endregion
    }

    /// <summary>
    /// Describes one template component by name, material, type string and closed flag; its
    /// vertices are added by callers through ComponentVertices.
    /// </summary>
    public class TemplateComponentDefinition
    {
        public TemplateComponentDefinition(String name, String material, String type, bool closed, String displayExpression, String parentComponent)
        {
            m_componentName = name;
            m_material = material;
            m_type = type;
            m_closed = closed;
            m_displayExpression = displayExpression;
            m_parentComponent = parentComponent;
        }

        /// <summary>
        /// Returns the live list, not a copy. Adding or removing through it changes the component's
        /// shape and the results of IsPointNameIn and HasArcs.
        /// </summary>
        public List<VertexDefinition> ComponentVertices
        {
            get { return m_vertices; }
        }

        /// <summary>
        /// True for any non-empty expression; the expression itself is not parsed here.
        /// </summary>
        public bool IsDisplayRule
        {
            get
            {
                if (String.IsNullOrEmpty(m_displayExpression))
                    return false;
                return true;
            }
        }

        public bool IsClosed
        {
            get { return m_closed; }
            set { m_closed = value; }
        }

        /// <summary>
        /// Exact, case-sensitive match, so a type of "normal" is neither a normal nor an
        /// end-condition component; a null type throws when either property is read.
        /// </summary>
        public bool IsNormalComponent
        {
            get
            {
                if (m_type.Equals("Normal"))
                    return true;
                return false;
            }
        }
        public bool IsEndConditionComponent
        {
            get
            {
                if (m_type.Equals("EndCondition"))
                    return true;
                return false;
            }
        }
        /// <summary>
        /// Scans vertices in list order and matches either the vertex point or its arc point by
        /// name. ArcPointName is null for a vertex without an arc point, so passing null returns
        /// true as soon as such a vertex is reached. For example, a single plain vertex named "P1"
        /// gives true for both "P1" and null.
        /// </summary>
        public bool IsPointNameIn(String myName)
        {
            foreach (VertexDefinition v in m_vertices)
            {
                if (myName == v.VertexName)
                    return true;
                if (myName == v.ArcPointName)
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Matches by name only, so a different TemplatePoint object with the same name also counts
        /// as present.
        /// </summary>
        public bool HasPoint(TemplatePoint templatePoint)
        {
            return IsPointNameIn(templatePoint.Name);
        }

        /// <summary>
        /// A component counts as having arcs when any vertex has an arc point or a positive fillet
        /// length; a zero or negative fillet length alone does not.
        /// </summary>
        public bool HasArcs()
        {
            foreach (VertexDefinition v in m_vertices)
            {
                if (v.HasArcPoint())
                    return true;
                if (v.FilletLength > 0)
                    return true;
            }
            return false;
        }
        public String ComponentName
        {
            get { return m_componentName; }
            set { m_componentName = value; }
        }
        public String MaterialName
        {
            get { return m_material; }
            set { m_material = value; }
        }
        
        public String ParentComponent
        {
            get { return m_parentComponent; }
            set { m_parentComponent = value; }
        }
        public String Description
        {
            get;
            set;
        }

        public String Type
        {
            get { return m_type; }
            set { m_type = value; }
        }

        public double Radius
        {
            get { return m_radius; }
            set { m_radius = value; }
        }
        public string DisplayExpression
        {
            get { return m_displayExpression; }
            set { m_displayExpression = value; }
        }

        public EndConditionTargetDefinition EndConditionTarget
        {
            get { return m_endConditionTarget; }
            set { m_endConditionTarget = value; }
        }

        public bool UseSuperNonLinearLength
        {
            get;
            set;
        }

        public bool ExcludeFromTopBottomMesh
        {
            get;
            set;
        }

        public String MaterialPath
        {
            get;
            set;
        }


        public String NameOverride
        {
            get;
            set;
        }

        public TemplateDefinition ParentTemplate
        {
            get;
            set;
        }
        #region Private Members

        private string m_componentName;
        private string m_parentComponent;
        private string m_material;
        private string m_type;
        private string m_displayExpression;
        private bool m_closed;
        private double m_radius;
        /// <summary>
        /// Created with the object and never replaced, so ComponentVertices never returns null.
        /// </summary>
        private List<VertexDefinition>  m_vertices = new List<VertexDefinition>();
        private EndConditionTargetDefinition m_endConditionTarget;
        #endregion
    }
}
