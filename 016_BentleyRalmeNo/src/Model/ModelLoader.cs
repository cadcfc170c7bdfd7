using Bentley.RalmeNo.DomainModel;

namespace Bentley.RalmeNo.Model
{
    /// <summary>
    /// Base of the civil models' loaders: a domain model loader over the schema factories the model brings.
    /// </summary>
    public abstract class ModelLoader : DomainModelLoader
    {
        protected ModelLoader(params DomainSchemaBuilder[] schemaBuilders)
            : base(schemaBuilders)
        {
        }
    }
}
