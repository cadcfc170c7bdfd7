using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    /// <summary>
    ///
    /// EC Definition:
    ///
    ///         <![CDATA[
    ///             <Class typeName="ArcBetweenElementArcRule" displayLabel="LT Arc Between Element and Arc" isAbstract="false" description="An ArcBetweenElementArcRule allows a transition to be defined by an arc and an element">
    ///                 <BaseClass>ComplexTransitionRule</BaseClass>
    ///                 <BaseClass>ArcByElementRule</BaseClass>
    ///            </Class>
    ///         ]]>
    /// </summary>
    /// <see cref="ECClassBinder"/>
    public class ECArcBetweenElementArcRuleBinder
        {
        #region Class Definition

        private const string CLASS_ArcBetweenElementArcRule = "ArcBetweenElementArcRule";

        private static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
            {
            get
                {
                if (m_class == null)
                    {
                    // Only the complex transition rule binder is passed as the base, though the
                    // schema text lists two base classes.
                    m_class = ModelLightweightClass.Create<ArcBetweenElementArcRule>(CLASS_ArcBetweenElementArcRule, ECComplexTransitionRuleBinder.Class , () => ArcBetweenElementArcRule.Create());
                    }

                return m_class;
                }
            }

        #endregion Class Definition
        }
    }
