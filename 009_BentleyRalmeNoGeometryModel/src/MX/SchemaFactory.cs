namespace Bentley.RalmeNo.GeometryModel.MX
{
    using Bentley.Collections;
    using Bentley.ECObjects;
    using Bentley.ECObjects.Instance;
    using Bentley.ECObjects.Schema;
    using Bentley.ECObjects.Units;
    using Bentley.ECObjects.XML;
    using Bentley.ECObjects.Transformation;
    
    using Bentley.RalmeNo.GeometryModel.MX;
    using Bentley.RalmeNo.Model;
    using Bentley.RalmeNo.Model.EC;
    using Bentley.RalmeNo.Objects.RuleManagement.EC;

    using Bentley.RalmeNo.DomainModel;
    using Bentley.EC.Persistence;
    
#pragma warning disable 1591

/// <summary>
    /// Class SchemaFactory provides methods to bootstrap the EC schema for MX.
    /// </summary>
    public sealed class SchemaFactory : CivilSchemaBuilder
    {
        /// <summary>
        /// Constructor is internal to allow for unit testing while preventing
        /// outside classes from directly constructing this class.
        /// </summary>
        internal SchemaFactory() : base("MX", MX_SCHEMA_REVISION) { }

        /// <summary>
        /// Called by the CivilSchemaBuilder base class to fill the MX schema.
        /// </summary>
        protected override void InitializeSchema()
        {
            // Initialize any of the MX feature's EC Schema and ECClasses.
            Initialize(this.Schema);
        }

        private void Initialize(IECSchema schema)
        {
            // Add PreviousNameCollection Schema Customer Attribute.
            // The default previous namespace is "Bentley_Civil__Model_ContentManagement_MX".
                var previousNames = new PreviousNameCollection(schema);
                // Maps the earlier schema name and version onto MX so data stored under that name
                // still loads.
                previousNames.AddPreviousNameEntry("Bentley_Civil__Model_ContentManagement_MX", "Bentley_Civil__Model_ContentManagement_MX.01.01", false);
                PreviousNameCollectionAccessor.SetIn(schema, previousNames);

            AddDomainClasses(schema);
            AddRelationships(schema);
        }

        /// <summary>
        /// Creates the EC classes for hosting standalone domain instances and attaches them to the given schema.
        /// </summary>
        /// <param name="schema">The EC schema to which new classes are added.</param>
        private static void AddDomainClasses(IECSchema schema)
        {
            // Every binder class that MX instances use must be added here, or those instances
            // cannot be read.
            schema.AddClass(EC.ECMasterStringAssociatorRuleBinder.Class);
        }

        /// <summary>
        /// Creates the EC relationships for the new classes and attaches them to the given schema.
        /// </summary>
        /// <param name="schema">The EC schema to which new relationships are added.</param>
        private static void AddRelationships(IECSchema schema)
        {

        }

        /// <summary>
        /// This is the schema revisions history for dll release. Whenever Domain schema gets modified, please add new version here,
        /// so that GenericSchemaLocater will be aware of it in order to merge with base domain schema.
        /// </summary>
        private static DomainSchemaBuilder.SchemaRevision MX_SCHEMA_REVISION = new DomainSchemaBuilder.SchemaRevision(48, 01);
    }


#pragma warning restore 1591
}
