/*
 * Defines the abstract lightweight EC class "BaseConstrainedPointOwnerRule" under the
 * geometric-entity-referencing rule class, and links it to the constrained-point 2d rule class
 * through two relationships. Both relationships read and write the same ContrainedPointsList.
 * AddRelations creates an "_Owner" relationship and a "_NotMandatoryOwner" relationship, each with
 * an integer "ContrainedPointTag" property. The list handlers choose between them by the
 * instance's OwnerIsMandatory flag, so for a given instance only one of the two relationships,
 * taken in the backward direction, reaches the list. AddRelations reads Class, so the class exists
 * before the relationships refer to it.
 */
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;


namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// Summary description for ECBaseConstrainedPointOwnerRuleBinder.
    /// </summary>
    public class ECBaseConstrainedPointOwnerRuleBinder
	{
        #region Framework

        #region Core functions

		/// <summary>
		/// Name under which the abstract EC class is created.
		/// </summary>
		const string m_name = "BaseConstrainedPointOwnerRule";

		/// <summary>
		/// The EC class.
		/// </summary>
		private static ModelLightweightClass m_class;

		/// <summary>
		/// Gets the class.
		/// </summary>
		/// <value>The class.</value>
		public static ModelLightweightClass Class
		{
			get
			{
                if (null == m_class)
                {
                    // CreateAbstract is given no factory method, unlike the Create calls in the
                    // concrete binders, so this class has no instance-creation callback.
                    m_class = ModelLightweightClass.CreateAbstract<BaseConstrainedPointOwnerRule>(m_name, ECGeometricEntityReferencingRuleBinder.Class);

                    //	Set handlers
                    var get = new Bentley.RalmeNo.Objects.GetObjectListWithPropertiesDelegate(GetObjectListWithProperties);
                    var set = new Bentley.RalmeNo.Objects.SetObjectListWithPropertiesDelegate(SetObjectListWithProperties);
                    // The setter is passed first and the getter second.
                    m_class.SetObjectListWithPropertiesDelegates(set, get);
                }
                return m_class;
			}
		}	//	Class


        /// <summary>
        /// Both relationships call this, so each one carries the same integer "ContrainedPointTag"
        /// property.
        /// </summary>
        private static void AddProperties(Bentley.ECObjects.Schema.IECRelationshipClass relClass)
        {
            Bentley.RalmeNo.Objects.ModelRelationshipInfo.AddClass(relClass).AddProperty("ContrainedPointTag", Bentley.ECObjects.ECObjects.IntegerType);
        }


        /// <summary>
        /// Creates the relationship and adds to the schema.
        /// </summary>
        /// <param name="schema">The schema.</param>
        public static void AddRelations(Bentley.ECObjects.Schema.IECSchema schema)
        {
            // Source is this class with OneToMany cardinality and target is the constrained-point
            // 2d rule class with One, using Referencing strength.
            var relClass = Bentley.RalmeNo.Objects.ECHelpers.AddRelationship(schema,
                                                    "BaseGeometricRule__ConstrainedPointEntity2dRule_Owner",
                                                    Bentley.ECObjects.Schema.StrengthType.Referencing, Class, Cardinality.OneToMany,
                                                    new Bentley.ECObjects.Schema.IECClass[] { ECConstrainedPointEntity2dRuleBinder.Class },
                                                    Cardinality.One);
            Bentley.RalmeNo.Objects.ECHelpers.SetRelationshipTargetHasProperties(relClass);
            // Unlike the not-mandatory relationship built below, both the target and the source
            // constraints are marked mandatory here.
            Bentley.RalmeNo.Objects.ECHelpers.SetRelationshipConstraintIsMandatory(relClass.Target);
            Bentley.RalmeNo.Objects.ECHelpers.SetRelationshipConstraintIsMandatory(relClass.Source);
            // These target-side settings are repeated exactly for the second relationship.
            Bentley.RalmeNo.Objects.ECHelpers.SetRelationshipConstraintIsDependencyForwarder(relClass.Target);
            Bentley.RalmeNo.Objects.ECHelpers.SetRelationshipConstraintNoChangePropagationToParent(relClass.Target);
            Bentley.RalmeNo.Objects.ECHelpers.SetRelationshipConstraintReferenceCanHaveUnresolved(relClass.Target);
            AddProperties(relClass);

            // This relationship is built the same way as "_Owner", except that only its target
            // constraint is marked mandatory.
            var notMandatoryRelClass = Bentley.RalmeNo.Objects.ECHelpers.AddRelationship(schema,
                                                    "BaseGeometricRule__ConstrainedPointEntity2dRule_NotMandatoryOwner",
                                                    Bentley.ECObjects.Schema.StrengthType.Referencing, Class, Cardinality.OneToMany,
                                                    new Bentley.ECObjects.Schema.IECClass[] { ECConstrainedPointEntity2dRuleBinder.Class },
                                                    Cardinality.One);
            Bentley.RalmeNo.Objects.ECHelpers.SetRelationshipTargetHasProperties(notMandatoryRelClass);
            Bentley.RalmeNo.Objects.ECHelpers.SetRelationshipConstraintIsMandatory(notMandatoryRelClass.Target);
            Bentley.RalmeNo.Objects.ECHelpers.SetRelationshipConstraintIsDependencyForwarder(notMandatoryRelClass.Target);
            Bentley.RalmeNo.Objects.ECHelpers.SetRelationshipConstraintNoChangePropagationToParent(notMandatoryRelClass.Target);
            Bentley.RalmeNo.Objects.ECHelpers.SetRelationshipConstraintReferenceCanHaveUnresolved(notMandatoryRelClass.Target);
            AddProperties(notMandatoryRelClass);
        }	//	AddRelations

        #region Core functions

        /// <summary>
		/// Gets the IListWithProperties, if applicable, in the CifEntity.
		/// </summary>
		/// <param name="instance">The instance of the class whose IListWithProperties is needed.</param>
		/// <param name="relation">The IListWithProperties relation.</param>
		/// <returns>The IListWithProperties, or null.</returns>
		private static IListWithProperties GetObjectListWithProperties(object instance, Bentley.ECObjects.Schema.DirectedRelationship relation)
		{
			// Remains null unless the instance is a BaseConstrainedPointOwnerRule, the
			// relationship name matches a case, the flag agrees and the direction is Backward.
			IListWithProperties listWithProperties = null;

            var baseConstrainedPointOwnerRule = instance as BaseConstrainedPointOwnerRule;
            if (baseConstrainedPointOwnerRule != null)
            {
                switch (relation.RelationshipClass.Name)
                {
                    case "BaseGeometricRule__ConstrainedPointEntity2dRule_Owner":
                        // For example, an instance with OwnerIsMandatory true returns its list for
                        // "_Owner" taken backward, and null for "_NotMandatoryOwner". When the
                        // flag is false the two results are swapped.
                        if (baseConstrainedPointOwnerRule.OwnerIsMandatory && relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Backward)
                        {
                            return baseConstrainedPointOwnerRule.ContrainedPointsList;
                        }
                        break;
                    case "BaseGeometricRule__ConstrainedPointEntity2dRule_NotMandatoryOwner":
                        if (!baseConstrainedPointOwnerRule.OwnerIsMandatory && relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Backward)
                        {
                            return baseConstrainedPointOwnerRule.ContrainedPointsList;
                        }
                        break;
                }
            }

			// Reached for other instance types, unknown names, a Forward direction, or a flag that
			// does not match the relationship.
			return listWithProperties;
		}	//	GetObjectListWithProperties


		/// <summary>
		/// Sets the ListWithProperties, if applicable, in the CifEntity.
		/// </summary>
		/// <param name="instance">The instance of the class whose ListWithProperties has to be set.</param>
		/// <param name="relation">The IListWithProperties relation.</param>
		/// <param name="list">The IListWithProperties to be set.</param>
		private static void SetObjectListWithProperties(object instance, Bentley.ECObjects.Schema.DirectedRelationship relation, IListWithProperties list)
		{
            // Follows the same selection as GetObjectListWithProperties, so a list is written only
            // through the relationship that the getter would read.
            var baseConstrainedPointOwnerRule = instance as BaseConstrainedPointOwnerRule;
            if (baseConstrainedPointOwnerRule != null)
            {
                switch (relation.RelationshipClass.Name)
                {
                    case "BaseGeometricRule__ConstrainedPointEntity2dRule_Owner":
                        if (baseConstrainedPointOwnerRule.OwnerIsMandatory && relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Backward)
                        {
                            // Replaces the current list. The not-mandatory relationship cannot
                            // overwrite it while the flag is true.
                            baseConstrainedPointOwnerRule.ContrainedPointsList = list;
                        }
                        break;
                    case "BaseGeometricRule__ConstrainedPointEntity2dRule_NotMandatoryOwner":
                        if (!baseConstrainedPointOwnerRule.OwnerIsMandatory && relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Backward)
                        {
                            // When OwnerIsMandatory is false only this branch writes the list, and
                            // "_Owner" is ignored.
                            baseConstrainedPointOwnerRule.ContrainedPointsList = list;
                        }
                        break;
                }
            }
        }	//	SetObjectListWithProperties

        #endregion Core functions

        #endregion Core functions

        #endregion Framework

    }   //  ECBaseConstrainedPointOwnerRuleBinder
}
