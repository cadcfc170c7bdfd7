/*
 * Holds one constraint of a template point: a type string, a numeric value, up to two parent point
 * names and an optional parametric label. The Is properties compare the current type with the TXT
 * constants by exact, case-sensitive string equality. A type such as "horizontal", or any unlisted
 * string, makes IsHorizonal, IsVertical, IsSlope and IsNone all false. They also follow any later
 * change made through the Type setter, and TXT_Vector has no matching property here.
 */
using System;
using Bentley.RalmeNo.Model;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner
{
    public class TemplatePointConstraint
    {
        private string m_type;
        private double m_value;
        private string m_parentPointName;
        private string m_parentPointName2;

        public const string TXT_Horizontal = "Horizontal";
        public const string TXT_Vertical = "Vertical";
        public const string TXT_Slope = "Slope";
        public const string TXT_None = "None";
        public const string TXT_Vector = "Vector";

        public TemplatePointConstraint(string type, double value, string parentPointName)
        {
            m_type = type;
            m_value = value;
            m_parentPointName = parentPointName;
        }

        /// <summary>
        /// Chains to the three-argument constructor and then adds the second parent name. The
        /// shorter constructor leaves ParentPointName2 null.
        /// </summary>
        public TemplatePointConstraint(string type, double value,
            string parentPointName, string parentPointName2) : this(type, value, parentPointName)
        {
            m_parentPointName2 = parentPointName2;
        }

        public bool IsHorizonal
        {
            get
            {
                if (m_type == TemplatePointConstraint.TXT_Horizontal)
                {
                    return true;
                }

                return false;
            }
        }

        public bool IsVertical
        {
            get
            {
                if (m_type == TemplatePointConstraint.TXT_Vertical)
                {
                    return true;
                }

                return false;
            }
        }

        public bool IsSlope
        {
            get
            {
                if (m_type == TemplatePointConstraint.TXT_Slope)
                {
                    return true;
                }

                return false;
            }
        }

        public bool IsNone
        {
            get
            {
                // A None type counts only when no parent point is named. Type None with parent
                // "P1" gives false, while None with a null or empty parent gives true.
                if (m_type == TemplatePointConstraint.TXT_None && string.IsNullOrEmpty(m_parentPointName))
                {
                    return true;
                }

                return false;
            }
        }

        public string ParentPointName
        {
            set { m_parentPointName = value; }
            get { return m_parentPointName; }
        }

        public double Value
        {
            set { m_value = value; }
            get { return m_value; }
        }

        public string Type
        {
            set { m_type = value; }
            get { return m_type; }
        }

        public string ParentPointName2
        {
            set { m_parentPointName2 = value; }
            get { return m_parentPointName2; }
        }
        /// <summary>
        /// Neither constructor sets this auto-property, so it starts null.
        /// </summary>
        public string ParametricLabel
        {
            get; set;
        }
    }
}
