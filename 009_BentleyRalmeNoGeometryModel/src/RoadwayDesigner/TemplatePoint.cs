/*
 * Represents one named point of a roadway template with its position, feature and style names, and
 * two constraints that tie it to parent points. The derived getters check Constraint1 before
 * Constraint2 and use the first constraint of the requested kind. When neither matches, they fall
 * back to X, Y, zero or an empty string. TemplateDefinition uses these getters to find origin
 * points and build parent-child chains. After Compute, Copy takes recomputed values back from the
 * reloaded definition.
 */
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.ContentManagementModel;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner
{
    public class TemplatePoint
    {
        /// <summary>
        /// Constraints are set only here, because Constraint1 and Constraint2 have no setters.
        /// </summary>
        public TemplatePoint(string name, string featureName, string styleName, bool includeInSubgrade, double x, double y, int superelevationFlag, string styleConstraintName, string styleConstraintMode, double styleConstraintRange, TemplatePointConstraint constraint1, TemplatePointConstraint constraint2)
        {
            m_pointName = name;
            m_featureName = featureName;
            m_style = styleName;
            m_includeInSubgrade = includeInSubgrade;
            m_x = x;
            m_y = y;
            m_superelevationFlag = superelevationFlag;
            m_constraint1 = constraint1;
            m_constraint2 = constraint2;
            this.m_styleConstraintName = styleConstraintName;
            this.m_styleConstraintMode = styleConstraintMode;
            this.m_styleConstraintRange = styleConstraintRange;
        }

        public string StyleConstraintName
        {
            get
            {
                return m_styleConstraintName;
            }
            set
            {
                m_styleConstraintName = value;
            }
        }

        public string StyleConstraintMode
        {
            get
            {
                return m_styleConstraintMode;
            }
            set
            {
                m_styleConstraintMode = value;
            }
        }

        public double StyleConstraintRange
        {
            get
            {
                return m_styleConstraintRange;
            }
            set
            {
                m_styleConstraintRange = value;
            }
        }

        public string Name
        {
            get { return m_pointName; }
            set { m_pointName = value; }
        }
        public double X
        {
            get { return m_x; }
            set { m_x = value; }
        }
        public double Y
        {
            get { return m_y; }
            set { m_y = value; }
        }
        public string FeatureName
        {
            get { return m_featureName; }
            set { m_featureName = value; }
        }
        public string StyleName
        {
            get { return m_style; }
            set { m_style = value; }
        }
        public bool IncludeInSubgrade
        {
            get { return m_includeInSubgrade; }
            set { m_includeInSubgrade = value; }
        }
        public int SuperelvationFlag
        {
            get { return m_superelevationFlag; }
            set { m_superelevationFlag = value; }
        }

        public TemplatePointConstraint Constraint1
        {
            get { return m_constraint1; }
        }
        public TemplatePointConstraint Constraint2
        {
            get { return m_constraint2; }
        }
        /// <summary>
        /// True when either constraint is horizontal; the vertical and slope checks below follow
        /// the same pattern.
        /// </summary>
        public bool IsOneConstraintHorizontal
        {
            get
            {
                if (m_constraint1.IsHorizonal)
                    return true;
                if (m_constraint2.IsHorizonal)
                    return true;
                return false;
            }
        }

        public bool IsOneConstraintVertical
        {
            get
            {
                if (m_constraint1.IsVertical)
                    return true;
                if (m_constraint2.IsVertical)
                    return true;
                return false;
            }
        }
        public bool IsOneConstraintSlope
        {
            get
            {
                if (m_constraint1.IsSlope)
                    return true;
                if (m_constraint2.IsSlope)
                    return true;
                return false;
            }
        }

        /// <summary>
        /// Uses the same both-constraints-none test that TemplateDefinition.GetOriginPoints starts
        /// from.
        /// </summary>
        public bool IsOriginPoint
        {
            get
            {
                if (m_constraint1.IsNone && m_constraint2.IsNone)
                    return true;
                return false;
            }
        }

        /// <summary>
        /// Returns the Value of the first horizontal constraint and falls back to X. For example,
        /// Constraint1 vertical with -0.5 and Constraint2 horizontal with 3.0 gives 3.0 here, -0.5
        /// from GetVerticalOffset and 0 from GetSlope.
        /// </summary>
        public double GetHorizontalOffset
        {
            get
            {
                if (m_constraint1.IsHorizonal)
                    return m_constraint1.Value;
                if (m_constraint2.IsHorizonal)
                    return m_constraint2.Value;
                return m_x;
            }
        }

        public double GetVerticalOffset
        {
            get
            {
                if (m_constraint1.IsVertical)
                    return m_constraint1.Value;
                if (m_constraint2.IsVertical)
                    return m_constraint2.Value;
                return m_y;
            }
        }

        /// <summary>
        /// Returns 0 when no constraint is a slope, so a zero result cannot tell a missing slope
        /// constraint from one whose value is zero.
        /// </summary>
        public double GetSlope
        {
            get
            {
                if (m_constraint1.IsSlope)
                    return m_constraint1.Value;
                if (m_constraint2.IsSlope)
                    return m_constraint2.Value;
                return 0;
            }
        }

        /// <summary>
        /// Only checks that a style constraint name is set; mode and range are not consulted.
        /// </summary>
        public bool IsHorizontalStyleConstraint
        {
            get
            {
                if (string.IsNullOrEmpty(m_styleConstraintName)){
                    return false;
                }
                return true;
            }
        }
        /// <summary>
        /// True when neither constraint names a parent point, whatever kind the constraints are.
        /// </summary>
        public bool IsParentBaseline
        {
            get
            {
                if (string.IsNullOrEmpty(m_constraint2.ParentPointName) && string.IsNullOrEmpty(m_constraint1.ParentPointName))
                    return true;
                return false;
            }
        }

        /// <summary>
        /// Returns an empty string, not null, when no constraint is horizontal. A horizontal
        /// constraint with a null parent name still yields null, so callers in TemplateDefinition
        /// test the result with string.IsNullOrEmpty.
        /// </summary>
        public string GetHorizontalParent
        {
            get
            {
                if (m_constraint1.IsHorizonal)
                    return m_constraint1.ParentPointName;
                if (m_constraint2.IsHorizonal)
                    return m_constraint2.ParentPointName;

                return "";
            }
        }

        public string GetVerticalParent
        {
            get
            {
                if (m_constraint1.IsVertical)
                    return m_constraint1.ParentPointName;
                if (m_constraint2.IsVertical)
                    return m_constraint2.ParentPointName;
                return "";
            }
        }
        public string GetSlopeParent
        {
            get
            {
                if (m_constraint1.IsSlope)
                    return m_constraint1.ParentPointName;
                if (m_constraint2.IsSlope)
                    return m_constraint2.ParentPointName;
                return "";
            }
        }

        /// <summary>
        /// Stores the entity by reference; TemplateDefinition.GetParentGeometry returns it when
        /// looking up this point's horizontal parent name.
        /// </summary>
        public void SetLinearEntity2d(LinearEntity2d geoemtry)
        {
            m_geometry = geoemtry;
        }

        public LinearEntity2d Geometry
        {
            get { return m_geometry; }
        }

        public bool IsTopPoint
        {
            get;
            set;
        }

        public int ControlledByParametric
        {
            get;
            set;
        }

        public bool YByExternalControl
        {
            get;
            set;
        }

        public bool XByExternalControl
        {
            get;
            set;
        }

        public double TransitionY
        {
            get;
            set;
        }

        public double TransitionX
        {
            get;
            set;
        }

        public double SuperNonLinearLength
        {
            get;
            set;
        }

        public bool IsPartOfBackbone
        {
            get;
            set;
        }

        public string SubgradeName
        {
            get;
            set;
        }

        public string StylePath
        {
            get;
            set;
        }

        public bool DoNotConstruct
        {
            get;
            set;
        }

        public bool SeekIntersection
        {
            get;
            set;
        }

        public bool PlacePointAtIntersection
        {
            get;
            set;
        }

        public bool InfinteWidth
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

        private string m_pointName;
        private string m_featureName;
        private string m_style;
        private string m_styleConstraintName;
        private string m_styleConstraintMode;
        private bool m_includeInSubgrade;
        private double m_x;
        private double m_y;
        private double m_styleConstraintRange;
        private int m_superelevationFlag;

        private TemplatePointConstraint m_constraint1;
        private TemplatePointConstraint m_constraint2;
        private LinearEntity2d m_geometry;
        #endregion

        /// <summary>
        /// Called from TemplateDefinition.Compute with the reloaded point of the same name. Only
        /// position, top-point, parametric, external-control and transition values are taken; name,
        /// style, constraints, geometry and the other properties are left untouched.
        /// </summary>
        internal void Copy(TemplatePoint point)
        {
            X = point.X;
            Y = point.Y;
            IsTopPoint = point.IsTopPoint;
            ControlledByParametric = point.ControlledByParametric;
            YByExternalControl = point.YByExternalControl;
            XByExternalControl = point.XByExternalControl;
            TransitionY = point.TransitionY;
            TransitionX = point.TransitionX;
        }
    }
}
