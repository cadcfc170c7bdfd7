namespace Bentley.RalmeNo.GeometryModel.EC
{
    using Bentley.RalmeNo.Model;
    using Bentley.RalmeNo.GeometryModel.Rail.EC;
    using Bentley.RalmeNo.GeometryModel.SuperElevation.EC;
    using Bentley.ECObjects.Schema;

    /// <summary>
    /// The schema's revision, the groups of classes AddDomainClasses adds by name (speed table, superelevation,
    /// rail, sight visibility, key station list: the binders of those groups that no other group adds) and the
    /// relationships added after every class.
    /// </summary>
    public partial class SchemaFactory : CivilSchemaBuilder
    {
        /// <summary>
        /// Revision of the Geometry schema: the one of the Geometry_ContentManagement schema shipped with it in this
        /// library (later than every previous name the classes record, the last of which is 03.01).
        /// </summary>
        private static SchemaRevision GEOMETRY_SCHEMA_REVISION = new SchemaRevision(55, 4);

        private void AddRelationships(IECSchema schema)
        {
            // The base relationships first: the rule relationships refer back to the interval ones.
            AddGeometricModelBaseRelationships(schema);
            AddGeometricModelRuleRelationships(schema);
        }

        private void AddSpeedTableClasses(IECSchema schema)
        {
            schema.AddClass(ECSpeedTableBinder.Class);
            schema.AddClass(ECSpeedSectionBinder.Class);
            schema.AddClass(ECSpeedColumnBinder.Class);
            schema.AddClass(ECDesignSpeedBinder.Class);
            schema.AddClass(ECSpeedLimitBinder.Class);
            schema.AddClass(ECSpeedTableRuleBinder.Class);
        }

        private void AddSuperElevationClasses(IECSchema schema)
        {
            // The lane entity and the superelevation space are among the base geometric classes.
            schema.AddClass(ECSuperElevationLaneEntityNameSetBinder.Class);
            schema.AddClass(ECSuperElevationLaneEntityRuleBinder.Class);
            schema.AddClass(ECSuperElevationSectionNamedEntitySetBinder.Class);
            schema.AddClass(ECSuperElevationSectionNamedEntityBinder.Class);
            schema.AddClass(ECSuperElevationSectionNamedEntityRuleBinder.Class);
            schema.AddClass(ECSuperElevationNamedEntitySetBinder.Class);
            schema.AddClass(ECSuperElevationNamedEntityBinder.Class);
            schema.AddClass(ECSuperElevationNamedEntityRuleBinder.Class);
            schema.AddClass(ECSuperElevationShoulderNamedEntityBinder.Class);
            schema.AddClass(ECSuperElevationShoulderNamedEntityRuleBinder.Class);
            schema.AddClass(ECSuperElevationControlLineNamedEntityBinder.Class);
            schema.AddClass(ECSuperElevationControlLineNamedEntityRuleBinder.Class);
            schema.AddClass(ECSuperElevationTransitionEntityBinder.Class);
            schema.AddClass(ECSuperElevationTransitionEntityRuleBinder.Class);
        }

        private void AddRailClasses(IECSchema schema)
        {
            // The cant table base is among the base geometric classes.
            schema.AddClass(ECCantEntityNameSetBinder.Class);
            schema.AddClass(ECCantEntityBinder.Class);
            schema.AddClass(ECCantStationPointBinder.Class);
            schema.AddClass(ECCantRuleBinder.Class);
        }

        private void AddSightVisibilityClasses(IECSchema schema)
        {
            schema.AddClass(ECSightVisibilitySectionNameSetBinder.Class);
            schema.AddClass(ECSightVisibilitySectionNamedEntityBinder.Class);
            schema.AddClass(ECSightVisibilitySectionNamedEntityRuleBinder.Class);
        }

        private void AddKeyStationListClasses(IECSchema schema)
        {
            schema.AddClass(ECKeyStationListNameSetBinder.Class);
            schema.AddClass(ECKeyStationListBinder.Class);
            schema.AddClass(ECKeyStationPointBinder.Class);
            schema.AddClass(ECKeyStationListRuleBinder.Class);
        }
    }
}
