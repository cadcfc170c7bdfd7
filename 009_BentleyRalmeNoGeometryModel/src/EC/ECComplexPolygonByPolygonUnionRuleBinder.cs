using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.EC;
using Bentley.RalmeNo.Model.Wrapper;
using Bentley.RalmeNo.Model.EC;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.GeometryModel.Wrapper;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    /// <summary>
    /// Provides a reflection of the ComplexPolygonByPolygonUnionRule object type that is used by the EC File framework.
    /// </summary>
    class ECComplexPolygonByPolygonUnionRuleBinder
        {
        private const string CLASS_ComplexPolygonByPolygonUnionRule = "ComplexPolygonByPolygonUnionRule";

        private static ModelLightweightClass m_class;

        ///<summary>
        ///RTTI lightweight class describing the ComplexPolygonByPolygonUnionRule.
        ///</summary>
        public static ModelLightweightClass Class
            {
            get
                {
                if (m_class == null)
                    {
                    // The union rule is described as a child of the base geometric rule class,
                    // with Create as its factory. It is not marked obsolete, unlike the clip
                    // rules.
                    m_class = ModelLightweightClass.Create (CLASS_ComplexPolygonByPolygonUnionRule, ECBaseGeometricRuleBinder.Class, ComplexPolygonByPolygonUnionRule.Create);
                    }
   
                return m_class;
                }
            }
        }
    }
