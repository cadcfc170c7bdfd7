namespace Bentley.RalmeNo.GraphicalFiltersModel.EC
{
    using Bentley.RalmeNo.DomainModel;
    using Bentley.RalmeNo.Model;
    using Bentley.RalmeNo.Model.EC;
    using Bentley.RalmeNo.Objects;
    using Bentley.RalmeNo.Objects.Data;
    using Bentley.RalmeNo.CadSystem.Interfaces;
    using Bentley.ECObjects.Instance;
    using Bentley.ECObjects.Schema;
    using System.Collections.Generic;
    using Bentley.GeometryNET;

    [ModelExtensionLoader(ModelName=typeof(CivilModelLoader))]
    public class FilterGroupModelLoader : ModelLoader
    {
        public static FilterGroupModelLoader GetInstance()
        {
            if (s_instance == null)
            {
                s_instance = new FilterGroupModelLoader();
            }
            
            return s_instance;
        }

        private static FilterGroupModelLoader s_instance;

        private FilterGroupModelLoader()
            : base (new SchemaFactory())
        {
        }
    }

    /// <summary> 
    /// Schema factory class.
    /// </summary>
    public class SchemaFactory : CivilSchemaBuilder
    {
        internal SchemaFactory()
            : base("FilterGroups", GRAFICALFILTERS_SCHEMA_REVISION)
        {

        }

        protected override void InitializeSchema()
        {
            this.Initialize(this.Schema);
        }

        private void Initialize(IECSchema schema)
        {
            this.AddDomainClasses(schema);
            this.AddRelationships(schema);
        }

        private void AddDomainClasses(IECSchema schema)
        {
            schema.AddClass(ECFilterGroupModelBinder.Class);
            schema.AddClass(ECFilterGroupNameSetBinder.Class);
            schema.AddClass(ECFilterNameSetBinder.Class);
            schema.AddClass(ECFilterGroupBinder.Class);
            schema.AddClass(ECFilterBinder.Class);
        }

        private void AddRelationships(IECSchema schema)
        {
            ECHelpers.SetRelationshipConstraintSameModel(ECHelpers.AddRelationship(schema, "FilterGroupModel__FilterGroupNameSet", StrengthType.Embedding, ECFilterGroupModelBinder.Class, Cardinality.ZeroOne, new IECClass[] { ECFilterGroupNameSetBinder.Class }, Cardinality.ZeroOne));
            ECHelpers.SetRelationshipConstraintSameModel(ECHelpers.AddRelationship(schema, "FilterGroupModel__FilterNameSet", StrengthType.Embedding, ECFilterGroupModelBinder.Class, Cardinality.ZeroOne, new IECClass[] { ECFilterNameSetBinder.Class }, Cardinality.ZeroOne));
            ECHelpers.AddRelationship(schema, "FilterGroup__Filter", StrengthType.Referencing, ECFilterGroupBinder.Class, Cardinality.List, new IECClass[] { ECFilterBinder.Class }, Cardinality.List);
        }

        // GRAFICALFILTERS_SCHEMA_REVISION
        private static DomainSchemaBuilder.SchemaRevision GRAFICALFILTERS_SCHEMA_REVISION = new DomainSchemaBuilder.SchemaRevision(48, 1);
    }
}
