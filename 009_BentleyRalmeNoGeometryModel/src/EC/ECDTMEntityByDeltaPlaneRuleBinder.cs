using Bentley.RalmeNo.Model.Wrapper;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;

using Bentley.RalmeNo.Objects.EC;
using Bentley.RalmeNo.GeometryModel.Wrapper;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    /// <summary>
    /// Provides a reflection of the DTMEntityByDeltaPlaneRule object type that is used by the EC File framework.
    /// </summary>
    public class ECDTMEntityByDeltaPlaneRuleBinder
        {
        private const string CLASS_DTMEntityByDeltaPlaneRule = "DTMEntityByDeltaPlaneRule";
        
        private static Objects.ModelLightweightClass m_class;

        ///<summary>
        ///RTTI lightweight class describing the DTMEntityByDeltaPlaneRule.
        ///</summary>
        public static Objects.ModelLightweightClass Class
            {
            get
                {
                if (m_class == null)
                    {
                    // The parent's Class getter runs first, so the abstract delta base class
                    // exists before this derived class is created.
                    m_class = Objects.ModelLightweightClass.Create (CLASS_DTMEntityByDeltaPlaneRule, ECBaseDTMEntityDeltaRuleBinder.Class, DTMEntityByDeltaPlaneRule.Create);
                    }

                return m_class;
                }
            }
        }
    }
