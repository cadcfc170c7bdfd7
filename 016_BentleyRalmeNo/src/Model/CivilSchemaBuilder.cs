using Bentley.RalmeNo.DomainModel;

namespace Bentley.RalmeNo.Model
{
    /// <summary>
    /// Base of the civil schemas' factories (the base model's, the content-management model's and the models built on
    /// them): a domain schema named and revised by the factory, whose classes and relationships the factory adds in
    /// InitializeSchema. The schema is populated once; a load that is not to use the cache rebuilds it.
    /// </summary>
    public abstract class CivilSchemaBuilder : DomainSchemaBuilder
    {
        private bool m_populated;

        protected CivilSchemaBuilder(string schemaName, SchemaRevision schemaRevision)
            : base(schemaName, schemaRevision.Revision, schemaRevision.Subrevision, schemaRevision)
        {
        }

        /// <summary>Adds the schema's classes and relationships to Schema.</summary>
        protected abstract void InitializeSchema();

        protected override void PopulateSchema(bool notCached)
        {
            if (m_populated && !notCached)
                return;
            if (m_populated)
                Schema.Reset();
            InitializeSchema();
            m_populated = true;
        }
    }
}
