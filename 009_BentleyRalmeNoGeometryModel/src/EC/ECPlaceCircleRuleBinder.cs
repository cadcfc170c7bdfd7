/*
 * Registers the concrete EC class PlaceCircleRule on the class from
 * ECBaseLinElemHorizontalRuleBinder, with a factory for new rules. No EC properties are added. The
 * binder installs object holder delegates that link the rule's CircleRuleHolder to the
 * PlaceCircleRule__CircleRule relationship, and it does this once, when Class first builds and
 * caches the class.
 */
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    /// <summary>
    ///
    /// EC Definition:
    ///
    ///         <![CDATA[
    ///             <Class typeName="PlaceCircleRule" displayLabel="PlaceCircleRule" isAbstract="false" description="Allows a circle to be defined by an element">
    ///                 <BaseClass>BaseLinElemHorizontalRuleBinder</BaseClass>
    ///            </Class>
    ///         ]]>
    /// </summary>
    /// <see cref="ECClassBinder"/>
    public class ECPlaceCircleRuleBinder
        {
        #region Class Definition

        private const string CLASS_PlaceCircleRule = "PlaceCircleRule";

        private enum PropertyIndex
        {
            Hand = 1,
            StartDirectionMethod = 2,
            EndDirectionMethod = 3,

        }

        private static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
            {
            get
                {
                // Built once; later calls return the cached class with the holder delegates
                // already installed.
                if (m_class == null)
                    {   
                    m_class = ModelLightweightClass.Create<PlaceCircleRule>(CLASS_PlaceCircleRule, ECBaseLinElemHorizontalRuleBinder.Class, () => PlaceCircleRule.Create());
                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                    }

                return m_class;
                }
            }

        #endregion Class Definition

        #region Relationship

        /// <summary>
        /// Returns CircleRuleHolder only for PlaceCircleRule__CircleRule; any other relationship
        /// name yields null.
        /// </summary>
        private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
            {
            IObjectHolder holder = null;
            switch (relation.RelationshipClass.Name)
                {
                case "PlaceCircleRule__CircleRule":
                    return (instance as PlaceCircleRule).CircleRuleHolder;
                }

            return holder;
            }

        /// <summary>
        /// Replaces CircleRuleHolder for that relationship and ignores other names. The instance
        /// must be a PlaceCircleRule, or the as-cast yields null and the assignment throws.
        /// </summary>
        private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
            {
            switch (relation.RelationshipClass.Name)
                {
                case "PlaceCircleRule__CircleRule":
                    (instance as PlaceCircleRule).CircleRuleHolder = holder;
                    break;
                }
            }

        #endregion Relationship
        }
    }
