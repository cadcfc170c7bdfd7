using Bentley.RalmeNo.Objects;



namespace Bentley.RalmeNo.GeometryModel
    {
    /// <summary>
    /// Is used to construct a complex based on a pi rule;
    /// The PI rule and its related Transition and line segments are created with this controller.
    /// </summary>
    public class ComplexByPIRuleController : FilletRuleController
        {
        #region Members, constructors
        private ComplexPIHelper m_currentPIRule;

        /// <summary>
        /// Create a default instance of the controller.
        /// </summary>
        public ComplexByPIRuleController()
            {
            }

        /// <summary>
        /// Create an instance of the controller.
        /// </summary>
        /// <param name="objectSpace">The object space used to create complex.</param>
        /// <param name="complexRule">The complex rule associated with the controller.</param>
        public ComplexByPIRuleController(IObjectTracker objectSpace, ComplexPIHelper complexRule)
            {
            // A new empty fillet rule is started here; the object space argument is not kept.
            CurrentRule = FilletRule.Create();
            m_currentPIRule = complexRule;
            }
        #endregion

        #region Public properties/fields/constants
        /// <summary>
        /// the complex by pi controlled.
        /// </summary>
       public ComplexPIHelper CurrentComplexPIHelper
            {
            get
                {
                return m_currentPIRule;
                }
            }
        #endregion

        #region Public methods
        /// <summary>
        /// Sets the complex PI helper controlled by this controller.
        /// </summary>
        /// <param name="rule">The PI Rule to set up.</param>
        public void SetPIRule(ComplexPIHelper rule)
            {
            // This replaces the helper without changing CurrentRule.
            m_currentPIRule = rule;
            }
        #endregion  
        }
    }
