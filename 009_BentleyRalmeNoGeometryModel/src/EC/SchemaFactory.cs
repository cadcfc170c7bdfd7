/*
 * Builds the Geometry EC schema. The constructor passes a fixed schema name and revision to the
 * CivilSchemaBuilder base. A private helper then registers the roadway-designer classes into a
 * schema it is given. It takes each class from a binder type's static Class property, casts it to
 * IECClass and passes it to the schema's AddClass. The helper keeps no state of its own and only
 * changes the schema passed in.
 */
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.DomainModel;
using Bentley.RalmeNo.RoadwayDesigner;
using Bentley.RalmeNo.GeometryModel;
using Bentley.RalmeNo.GeometryModel.RoadwayDesigner.EC;

namespace Bentley.RalmeNo.GeometryModel.EC
{
	/// <summary>
	/// Factory for creating the Geometry Model EC Schema.
	/// </summary>
	public partial class SchemaFactory : CivilSchemaBuilder
	{
        /// <summary>
        /// Internal, so only code in the same assembly can create a factory. The base receives the
        /// name "Geometry" and the GEOMETRY_SCHEMA_REVISION constant, which together identify the
        /// schema built here.
        /// </summary>
        internal SchemaFactory() : base("Geometry", GEOMETRY_SCHEMA_REVISION) { }

        /// <summary>
        /// Adds 38 classes, one call each, in the order listed, changing the given schema in place
        /// and returning nothing. A new roadway-designer binder needs one more line of the same
        /// shape.
        /// </summary>
        private void AddRoadwayDesignerClasses(IECSchema schema)
        {
            // Each cast assumes the binder's Class value implements IECClass. If one does not, the
            // cast throws InvalidCastException and the classes after it are never added.
            schema.AddClass((IECClass)ECXMLFragmentBinder.Class);
            schema.AddClass((IECClass)ECBaseCorridorRuleBinder.Class);
            schema.AddClass((IECClass)ECCorridorRuleBinder.Class);
            schema.AddClass((IECClass)ECApplyTemplateCorridorRuleBinder.Class);
            schema.AddClass((IECClass)ECFeaturizedEntityNameSetBinder.Class);
            schema.AddClass((IECClass)ECBaseCorridorElementBinder.Class);
            schema.AddClass((IECClass)ECBaseCorridorElementRuleBinder.Class);
            schema.AddClass((IECClass)ECCorridorDropBinder.Class);
            schema.AddClass((IECClass)ECCorridorDropRuleBinder.Class);
            schema.AddClass((IECClass)ECKeyStationBinder.Class);
            schema.AddClass((IECClass)ECKeyStationRuleBinder.Class);
            schema.AddClass((IECClass)ECTemplateBinder.Class);
            schema.AddClass((IECClass)ECTemplateDropBinder.Class);
            schema.AddClass((IECClass)ECTransitionBinder.Class);
            schema.AddClass((IECClass)ECSecondaryAlignmentBinder.Class);
            schema.AddClass((IECClass)ECSecondaryAlignmentRuleBinder.Class);
            schema.AddClass((IECClass)ECParametricConstraintBinder.Class);
            schema.AddClass((IECClass)ECParametricConstraintRuleBinder.Class);
            schema.AddClass((IECClass)ECPointControlBinder.Class);
            schema.AddClass((IECClass)ECPointControlRuleBinder.Class);
            schema.AddClass((IECClass)ECEndConditionExceptionsBinder.Class);
            schema.AddClass((IECClass)ECEndConditionExceptionsRuleBinder.Class);
            schema.AddClass((IECClass)ECCurveWideningBinder.Class);
            schema.AddClass((IECClass)ECCurveWideningRuleBinder.Class);
            schema.AddClass((IECClass)ECPerimeterBySurfaceEntityRuleBinder.Class);
            schema.AddClass((IECClass)ECComplexPolygonByPolygonUnionRuleBinder.Class);
            schema.AddClass((IECClass)ECClipSurfaceEntityByComplexPolygonRuleBinder.Class);
            schema.AddClass((IECClass)ECClipLinearEntityByComplexPolygonRuleBinder.Class);
            schema.AddClass((IECClass)ECClipCorridorByComplexPolygonRuleBinder.Class);
            schema.AddClass((IECClass)ECTargetAliasBinder.Class);
            schema.AddClass((IECClass)ECTargetAliasNameSetBinder.Class);
            schema.AddClass((IECClass)ECMeshSurfaceByNameEntityRuleBinder.Class);
            schema.AddClass((IECClass)ECBooleanBySurfaceRuleBinder.Class);
            schema.AddClass((IECClass)ECBooleanCorridorBySurfaceRuleBinder.Class);
            schema.AddClass((IECClass)ECBooleanDTMEntityByTunnelRuleBinder.Class);
            schema.AddClass((IECClass)ECBooleanObjectBySurfaceRuleBinder.Class);
            schema.AddClass((IECClass)ECCorridorControlingRuleBinder.Class);
            // Last class added; new entries go below it.
            schema.AddClass((IECClass)ECMeshSurfaceBySolidEntityRuleBinder.Class);

        }
	}
}
