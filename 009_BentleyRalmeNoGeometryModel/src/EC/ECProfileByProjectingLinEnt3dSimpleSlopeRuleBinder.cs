using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// Concrete simple slope profile rule derived from the abstract line entity projection class.
    /// </summary>
    public static class ECProfileByProjectingLinEnt3dSimpleSlopeRuleBinder
    {
        //This must match the class name in the "rsc/schema/geometricRules.ecschema.xml" file
        private const string CLASS_ProfileByProjectingLinEnt3dSimpleSlopeRule = "ProfileByProjectingLinEnt3dSimpleSlopeRule";

        private static ModelLightweightClass m_class = null;
        public static ModelLightweightClass Class
        {
            get
            {
                if (null == m_class)
                {
                    // Create the "ProfileByProjectingLinEnt3dSimpleSlopeRule" model lightweigth class
                    m_class = ModelLightweightClass.Create<ProfileByProjectingLinEnt3dSimpleSlopeRule>(CLASS_ProfileByProjectingLinEnt3dSimpleSlopeRule, 
                        ECBaseProfileByProjectingLineEnt3dRuleBinder.Class, ProfileByProjectingLinEnt3dSimpleSlopeRule.Create);
                    // The class is marked for persistence in the master model right after
                    // creation, before it is cached and returned, so every caller of Class gets a
                    // class that already carries this setting.
                    ECHelpers.SetRuleShouldBePersistedInMasterModel(m_class);
                    // no properties defined for the "ProfileByProjectingLinEnt3dSimpleSlopeRule" model lightweigth class
                }
                return m_class;
            }
        }
    }
}
