/*
 * Registers the lightweight EC class for StationEquationRule on top of the base
 * constrained-point-owner rule class, and connects the rule's StationEquationHolder to
 * relationship handling. Instead of properties, the class gets an object-holder getter and setter
 * that respond only to the relationship class named StationingEquation__StationEquationRule.
 */
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// The StationEquationRule CIF custom class
    /// </summary>
    public class ECStationEquationRuleBinder
    {
        const string CLASS_StationEquationRule = "StationEquationRule";

        static private ModelLightweightClass m_class;

        static public ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // The parent class is read first, so it is built before this one derives from
                    // it.
                    m_class = ModelLightweightClass.Create<StationEquationRule>(CLASS_StationEquationRule, ECBaseConstrainedPointOwnerRuleBinder.Class, StationEquationRule.Create);

                    // The setter is passed first and the getter second.
                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                }

                return m_class;
            }
        }


        static private IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
        {
            IObjectHolder objectHolder = null;

            // Matched by the relationship class name; any other relationship gets null. The direct
            // cast throws if the instance is not a StationEquationRule.
            if (relation.RelationshipClass.Name == "StationingEquation__StationEquationRule")
                return ((StationEquationRule)instance).StationEquationHolder;

            return objectHolder;
        }

        static private void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            // Other relationships are ignored, so their holders are never stored on the rule.
            if (relation.RelationshipClass.Name == "StationingEquation__StationEquationRule")
                ((StationEquationRule)instance).StationEquationHolder = holder;
        }
    }
}
