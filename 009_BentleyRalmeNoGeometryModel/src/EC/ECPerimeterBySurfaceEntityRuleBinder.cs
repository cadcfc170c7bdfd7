using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Objects.EC;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    /// <summary>
    /// Provides a reflection of the PerimeterBySurfaceEntityRule object type that is used by the EC File framework.
    /// </summary>
     class ECPerimeterBySurfaceEntityRuleBinder
        {
        private const string CLASS_PerimeterBySurfaceEntityRule = "PerimeterBySurfaceEntityRule";

        private static Objects.ModelLightweightClass m_class;

        ///<summary>
        ///RTTI lightweight class describing the PerimeterBySurfaceEntityRule.
        ///</summary>
        public static Objects.ModelLightweightClass Class
            {
            get
                {
                if (m_class == null)
                    {
                    // The perimeter rule derives from the base 3D linear-entity rule class, not
                    // from a surface rule base.
                    m_class = Objects.ModelLightweightClass.Create (CLASS_PerimeterBySurfaceEntityRule, ECBaseLinEnt3dRuleBinder.Class, PerimeterBySurfaceEntityRule.Create);
                    }
   
                return m_class;
                }
            }
        }
    }
