using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Objects.EC;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    /// <summary>
    /// Provides a reflection of the ClipSurfaceEntityByComplexPolygonRule object type that is used by the EC File framework.
    /// </summary>
     class ECClipSurfaceEntityByComplexPolygonRuleBinder
        {
        private const string CLASS_ClipSurfaceEntityByComplexPolygonRule = "ClipSurfaceEntityByComplexPolygonRule";

        private static Objects.ModelLightweightClass m_class;

        ///<summary>
        ///RTTI lightweight class describing the ClipSurfaceEntityByComplexPolygonRule.
        ///</summary>
        public static Objects.ModelLightweightClass Class
            {
            get
                {
                if (m_class == null)
                    {
                    // The class is derived from the base geometric rule class, and Create builds
                    // instances on read.
                    m_class = Objects.ModelLightweightClass.Create (CLASS_ClipSurfaceEntityByComplexPolygonRule, ECBaseGeometricRuleBinder.Class, ClipSurfaceEntityByComplexPolygonRule.Create);
                        
                    // The class is marked obsolete so the schema still describes it while flagging
                    // it as superseded.
                    Bentley.RalmeNo.Objects.ECHelpers.SetClassIsObsoleteAttribute(m_class);
                    }
   
                return m_class;
                }
            }
        }
    }
