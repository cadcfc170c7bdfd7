using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;

using Bentley.RalmeNo.LinearGeometry.EC;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner.EC
    {
    /// <summary>
    /// ECClass binder for the CorridorDropRule class.
    /// </summary>
    public class ECCorridorDropRuleBinder
        {
        // -------------------------------------
        // semi constants
        // -------------------------------------
        private const string CLASS_CorridorDropRule = "CorridorDropRule";

        /// <summary>
        /// The class is built once on first access and not locked.
        /// </summary>
        private static ModelLightweightClass m_class;

        #region Properties

        /// <summary>
        ///   Gets the ECClass definition for the lightweight ECClass CorridorDropRule.
        /// </summary>
        /// <remarks>
        ///   The method is called when the ECSchema is needed for an ECClass.
        ///   It e.g. happens when a desired class is not found in the active ECSchema of the application
        ///   and an automatic schema upgrade / import is attempted.
        /// </remarks>
        /// <example>
        ///   The following code will trigger that the ECClass is reaturned to the caller:
        ///   <code>
        ///     <![CDATA[
        ///        var instance = GetInstanceByIdStatement.QueryFirst(queryId, idString) as ECElementInstance;
        ///        if (instance == null)
        ///            {
        ///            return null;
        ///            }
        ///        var managedInstance = instance.GetLightweightInstance();
        ///        var corridorRule = managedInstance as CorridorMemberDropRule;
        ///        if (corridorRule == null)
        ///            {
        ///            return null;
        ///            }
        ///     ]]>
        ///   </code>
        /// </example>
        public static ModelLightweightClass Class
            {
            get
                {
                if (m_class == null)
                    {
                    // The extra "true" argument is passed to Create; its meaning is defined by
                    // ModelLightweightClass. This class adds no properties or delegates, so
                    // everything comes from ECBaseCorridorElementRuleBinder.
                    m_class = ModelLightweightClass.Create<CorridorDropRule>(CLASS_CorridorDropRule, ECBaseCorridorElementRuleBinder.Class, true, CorridorDropRule.Create);
                    }
                return m_class;
                }
            }

        #endregion
        }
    }
