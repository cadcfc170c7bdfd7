using Bentley.GeometryNET;

using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.GeometryModel;
using System.Windows.Forms;

namespace Bentley.RalmeNo.GeometryModel.MX.EC
{
    /// <summary>
    /// Class ECMasterStringAssociatorRuleBinder provides model object accessible and returns a <see cref="ModelLightweightClass"/>
    /// object during deserialization based on ECClass name.
    /// </summary>
    public class ECMasterStringAssociatorRuleBinder
    {
        #region EC class definition constants
        /// <summary>
        /// This EC class name is what deserialization maps back to MasterStringAssociatorRule.
        /// Renaming it breaks loading of stored instances.
        /// </summary>
        private const string CLASS_MasterStringAssociatorRule = "MasterStringAssociatorRule";
        #endregion

        private static ModelLightweightClass m_class;

        /// <summary>
        /// Provides accessor to create a new instance of <see cref="MasterStringAssociatorRule"/> object.
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                // The class is built lazily on first access. The check is not locked, so two
                // threads arriving at once could each build one.
                if (null == m_class)
                {
                    // The class derives from the rule associator base class, and Create is the
                    // factory used to make instances from EC data.
                    m_class = Bentley.RalmeNo.Objects.ModelLightweightClass.Create
                        <MX.MasterStringAssociatorRule>
                        (CLASS_MasterStringAssociatorRule,
                        Bentley.RalmeNo.Model.EC.ECRuleAssociatorBaseBinder.Class, MX.MasterStringAssociatorRule.Create);
                }

                return m_class;
            }
        }
    }//class
}//namespace
