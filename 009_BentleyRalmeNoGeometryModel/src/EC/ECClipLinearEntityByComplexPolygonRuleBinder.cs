using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Objects.EC;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    /// <summary>
    /// Provides a reflection of the ClipLinearEntityByComplexPolygonRule object type that is used by the EC File framework.
    /// </summary>
    class ECClipLinearEntityByComplexPolygonRuleBinder
        {
        private const string CLASS_ClipLinearEntityByComplexPolygonRule = "ClipLinearEntityByComplexPolygonRule";

        private static Objects.ModelLightweightClass m_class;

        ///<summary>
        ///RTTI lightweight class describing the ClipLinearEntityByComplexPolygonRule.
        ///</summary>
        public static Objects.ModelLightweightClass Class
            {
            get
                {
                if (m_class == null)
                    {
                    // The parent class here is the enhanced rule binder, whereas the clip-surface
                    // binder uses the base geometric rule binder.
                    m_class = Objects.ModelLightweightClass.Create (CLASS_ClipLinearEntityByComplexPolygonRule, Objects.ECClassBinder<Model.EC.ECEnhancedRuleBinder>.Class, ClipLinearEntityByComplexPolygonRule.Create);
                        
                    // The class is still registered so older stored rules load, but it is flagged
                    // obsolete in the schema.
                    Bentley.RalmeNo.Objects.ECHelpers.SetClassIsObsoleteAttribute(m_class);
                    }
   
                return m_class;
                }
            }
        }
    }
