/*
 * Builds the ModelDetailing EC schema. InitializeSchema, overriding the CivilSchemaBuilder base,
 * fills this.Schema with every model-detailing class from the binders and then with the
 * relationships among them. Each binder's Class getter builds its lightweight class on first use
 * and then returns the cached object. The relationships therefore refer to the same class objects
 * already added to the schema. All five relationships are embedding relationships with ZeroOrOne
 * at both ends, and they differ only in the constraint flags set on them afterwards.
 */
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.DomainModel;
using Bentley.RalmeNo.GeometryModel.EC;
using Bentley.RalmeNo.LinearGeometry.EC;
using Bentley.RalmeNo.LinearGeometry.Regression.EC;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Bentley.Civil;

namespace Bentley.RalmeNo.GeometryModel.ModelDetailing.EC
{
    /// <summary>
    /// Provides methods to create the CIF Geometry Model Detailing Domain Schema
    /// </summary>
    public sealed class SchemaFactory : CivilSchemaBuilder
    {
        /// <summary>
        /// Constructs the Schema Factory.
        /// Internal as the factory should be constructed by the SchemaBuilder class indirectly
        /// through CreateSchema method.
        /// </summary>
        internal SchemaFactory() : base ("ModelDetailing", MODELDETAILING_SCHEMA_REVISION)     
        {
        }

        /// <summary>
        /// Static initializers run before the first instance constructor, so this revision is
        /// already set when the constructor passes it to the base.
        /// </summary>
        private static DomainSchemaBuilder.SchemaRevision MODELDETAILING_SCHEMA_REVISION = new DomainSchemaBuilder.SchemaRevision(4, 1);

        /// <summary>
        /// Initializes the ECSchema definition with the internal CIF classes
        /// </summary>
        /// <param name="schema">The schema to initialize</param>
        private static void Initialize(IECSchema schema)
        {
            // Classes are added first, so the relationships added next connect classes already in
            // the schema.
            AddDomainClasses(schema);
            AddRelationships(schema);
        }

        protected override void InitializeSchema()
        {
            // Fills the schema held by the base builder with the classes and relationships below.
            Initialize(this.Schema);
        }

        /// <summary>
        /// Creates and adds domain classes from the CIF Domain to the ECSchema definition..
        /// </summary>
        /// <param name="schema">The schema to which the model detailing classes are added.</param>
        private static void AddDomainClasses(IECSchema schema)
        {
            // OBJECTS
            schema.AddClass(ECModelDetailingModelBinder.Class);
            // Each Class getter builds its class on its first call. The order here only fixes the
            // order in which the classes are added.
            schema.AddClass(ECPortalBinder.Class);            
            schema.AddClass(ECPortalRuleBinder.Class);
            schema.AddClass(ECPortalEntityNameSetBinder.Class);
            schema.AddClass(ECConicSlopeBinder.Class);
            schema.AddClass(ECConicSlopeRuleBinder.Class);
            schema.AddClass(ECConicSlopeEntityNameSetBinder.Class);
            schema.AddClass(ECBooleanCSlopeEntityByDTMRuleBinder.Class);
            schema.AddClass(ECGetCSlopeDTMCutFillMeshRuleBinder.Class);
            schema.AddClass(ECCulvertRuleBinder.Class);
            schema.AddClass(ECCulvertProfileRuleBinder.Class);
            schema.AddClass(ECMeshSurfaceByProjectPortalCurvesRuleBinder.Class);
        }

        private static void AddRelationships(IECSchema schema)
        {
            // Model to portal name set, ZeroOrOne at each end. The target constraint is then
            // marked mandatory and the relationship same-element.
            IECRelationshipClass rel = ECHelpers.AddRelationship(schema,
                "ModelDetailingModel__PortalEntityNameSet",
                StrengthType.Embedding,
                ECModelDetailingModelBinder.Class, Cardinality.ZeroOrOne,
                new IECClass[] { ECPortalEntityNameSetBinder.Class }, Cardinality.ZeroOrOne);

            // Calls on rel.Target and rel.Source act on the ends of the relationship just added,
            // so each group of calls must follow its own AddRelationship.
            ECHelpers.SetRelationshipConstraintIsMandatory(rel.Target);
            ECHelpers.SetRelationshipConstraintSameElement(rel);

            rel = ECHelpers.AddRelationship(schema,
                "ModelDetailingModel__ConicSlopeEntityNameSet",
                StrengthType.Embedding,
                ECModelDetailingModelBinder.Class, Cardinality.ZeroOrOne,
                new IECClass[] { ECConicSlopeEntityNameSetBinder.Class }, Cardinality.ZeroOrOne);

            ECHelpers.SetRelationshipConstraintIsMandatory(rel.Target);
            ECHelpers.SetRelationshipConstraintSameElement(rel);

            // This relationship has both ends mandatory and is same-element, and it marks its
            // source as dependency target and dependency. The conic slope rule relationship at the
            // end is set up the same way.
            rel = ECHelpers.AddRelationship(schema,
                "PortalEntity__PortalRule",
                StrengthType.Embedding,
                ECPortalBinder.Class, Cardinality.ZeroOrOne,
                new IECClass[] { ECPortalRuleBinder.Class }, Cardinality.ZeroOrOne);

            ECHelpers.SetRelationshipConstraintIsMandatory(rel.Target);
            ECHelpers.SetRelationshipConstraintIsMandatory(rel.Source);
            ECHelpers.SetRelationshipConstraintSameElement(rel);
            ECHelpers.SetRelationshipConstraintIsDependencyTarget(rel.Source);
            ECHelpers.SetRelationshipConstraintIsDependency(rel.Source);

            // Unlike the rule relationships, this one sets only the target mandatory. It marks the
            // source for graphic hierarchy and the target for no persisted change propagation.
            rel = ECHelpers.AddRelationship(schema,
                "PortalEntity__ParametricCellEntity",
                StrengthType.Embedding,
                ECPortalBinder.Class, Cardinality.ZeroOrOne,
                new IECClass[] { ECParametricCellEntityBinder.Class }, Cardinality.ZeroOrOne);

            ECHelpers.SetRelationshipConstraintIsMandatory(rel.Target);
            ECHelpers.SetRelationshipConstraintGraphicHierarchy(rel.Source);
            ECHelpers.SetRelationshipConstraintNoPersistChangePropagation(rel.Target);

            // This name must match the string ECConicSlopeBinder compares in its holder delegates.
            // Otherwise the creating-rule holder is not found.
            rel = ECHelpers.AddRelationship(schema, "REL_ConicSlopeEntity__CreatingRuleEntity", StrengthType.Embedding,
                ECConicSlopeBinder.Class, Cardinality.ZeroOrOne,
                new IECClass[] { ECConicSlopeRuleBinder.Class }, Cardinality.ZeroOrOne);

            ECHelpers.SetRelationshipConstraintIsMandatory(rel.Target);
            ECHelpers.SetRelationshipConstraintIsMandatory(rel.Source);
            ECHelpers.SetRelationshipConstraintSameElement(rel);
            ECHelpers.SetRelationshipConstraintIsDependencyTarget(rel.Source);
            ECHelpers.SetRelationshipConstraintIsDependency(rel.Source);
        }
    }
}
