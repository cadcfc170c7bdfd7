/*
 * Checks the schemas that the geometry model loader builds once plug-ins are located and the civil
 * model is loaded, and several binder behaviours read through those schemas. The constructor runs
 * before each test, so every test sees a loaded model. The tests read schema order and class
 * lists, an array property type, unit conversion, and computed instance values from the binders'
 * classes.
 */
using System;
using System.Linq;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.GeometryNET;
using Bentley.RalmeNo;
using Bentley.RalmeNo.DomainModel;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.GeometryModel;
using Bentley.RalmeNo.GeometryModel.EC;
using Bentley.RalmeNo.GeometryModel.ModelDetailing;
using Bentley.RalmeNo.GeometryModel.ModelDetailing.EC;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.TerrainModelNET;
using Xunit;

namespace GeometryModel.Tests
{
    // The geometry model as the domain model manager loads it: its loader, found among the plug-ins as the extension of
    // the terrain filter model, builds its schemas after the civil, filter group and terrain filter models.
    public class SchemaFactoryTests
    {
        public SchemaFactoryTests()
        {
            // Plug-in classes are looked up in the assemblies of the test's base directory whose
            // names match the pattern, before the civil model is loaded.
            PlugInManager.Instance.LocatePlugInClassesInAssemblies(AppDomain.CurrentDomain.BaseDirectory, "Bentley.RalmeNo.*.dll");
            CivilModelLoader.GetInstance().Load(true);
        }

        [Fact]
        public void LoadingTheCivilModelBuildsTheGeometrySchemasWithEachGroupAndItsRelationships()
        {
            // Names of every loaded schema in load order, set against the geometry loader's own
            // four.
            string[] loaded = DomainModelLoader.AllLoadedSchemas.Select(s => s.Name).ToArray();
            string[] geometry = GeometryModelLoader.GetInstance().Schemas.Select(s => s.Name).ToArray();
            Assert.Equal(new[] { "LW_Geometry", "LW_Geometry_ContentManagement", "LW_ModelDetailing", "LW_MX" }, geometry);
            // Skipping up to and including the filter-groups schema must leave exactly the
            // geometry schemas, so they load right after it and nothing loads after them.
            Assert.Equal(geometry, loaded.Skip(Array.IndexOf(loaded, "LW_DTMFilterGroups") + 1));

            // The first geometry schema, LW_Geometry, is the one the class, property and
            // relationship checks read.
            IECSchema schema = GeometryModelLoader.GetInstance().Schemas.First();
            // Class names as a flat array, so that Assert.Single can count each name.
            string[] names = schema.GetClasses().Select(c => c.Name).ToArray();
            // One class of each group AddDomainClasses adds by name, each registered once.
            foreach (string name in new[] { "GeometricModel", "SpeedTable", "SpeedTableRule", "SuperElevationSectionNamedEntity",
                "SuperTransitionEntity", "CantEntity", "CantRule", "SightVisibilitySectionNamedEntity", "KeyStationListEntity",
                "KeyStationListRule", "DTMSlopeTraceComponent", "DTMPondAnalysisComponent", "DTMEntityBySelectedElementsSource", "BaseCorridorRule" })
                Assert.Single(names, name);
            // Option properties the binders build and add to their classes.
            Assert.NotNull(schema["BaseDTMEntityDeltaRule"]["DeltaMethod"]);
            // Indexing by class name, then by property name, finds each option property on its
            // class.
            Assert.NotNull(schema["RuledSurfaceByProjectingLinEnt3dSlopeRule"]["EndDistanceMethod"]);
            // The base and the rule relationships, added after the classes.
            foreach (string name in new[] { "GeometricSpace__GeometricEntity", "SpeedTable__SpeedSection", "CantEntity__CantStationPoint",
                "SuperElevation__SuperElevationRule", "DTMSlopeTraceComponent__GeometryAspect" })
                Assert.IsAssignableFrom<IECRelationshipClass>(schema[name]);
        }

        [Fact]
        public void TheConicSlopeTerrainRulesBindTheirFeatureIdsAsAnArray()
        {
            // One feature id in each rule, with different values 42 and 43, so a mix-up between
            // rules or binders would show.
            BooleanCSlopeEntityByDTMRule boolean = BooleanCSlopeEntityByDTMRule.Create();
            GetCSlopeDTMCutFillMeshRule cutFill = GetCSlopeDTMCutFillMeshRule.Create();
            boolean.DTMFeaturedIds.Add(new DTMFeatureId(42));
            cutFill.DTMFeaturedIds.Add(new DTMFeatureId(43));

            // Each tuple pairs a rule with its binder's class and the id text expected back.
            foreach (var (rule, ecClass, id) in new (object, IECClass, string)[] { (boolean, ECBooleanCSlopeEntityByDTMRuleBinder.Class, "42"),
                (cutFill, ECGetCSlopeDTMCutFillMeshRuleBinder.Class, "43") })
            {
                // The array property's name is the class name followed by the _dtmFeaturedIds
                // suffix.
                LightweightProperty property = (LightweightProperty)ecClass[ecClass.Name + "_dtmFeaturedIds"];
                LightweightArrayType array = (LightweightArrayType)property.Type;
                // The array type reads the count and the items from the rule object; the id comes
                // back as its number in text.
                Assert.Equal(1, array.GetCount(rule, property.PropertyData, null));
                Assert.Equal(id, array.GetNativeValue(rule, property.PropertyData, 0, null));
            }
        }

        [Fact]
        public void ConvertingUnitsScalesTheInternalStationEquationsStationLengthAndPIPosition()
        {
            InternalStationEquation equation = InternalStationEquation.Create();
            equation.EquivalentStation = 1000.0;
            equation.Length = 20.0;
            equation.PIPositionX = 100.0;
            equation.PIPositionY = 200.0;
            equation.PIPositionZ = 10.0;

            // Feet to metres.
            ECInternalStationEquationBinder.Class.GetConvertUnitsDelegate()(equation, new ConvertUnitsInfo { CoordinateScaleFactor = 0.3048 });

            // Each value is multiplied by 0.3048: 1000 becomes 304.8, 20 becomes 6.096, and the PI
            // position (100, 200, 10) becomes (30.48, 60.96, 3.048).
            Assert.Equal(304.8, equation.EquivalentStation, 9);
            Assert.Equal(6.096, equation.Length, 9);
            Assert.Equal(30.48, equation.PIPositionX, 9);
            Assert.Equal(60.96, equation.PIPositionY, 9);
            Assert.Equal(3.048, equation.PIPositionZ, 9);
        }

        [Fact]
        public void AMeshSurfaceEntitysVolumeIsThatOfItsMesh()
        {
            // A closed 2 x 1 x 1 box, each face counter-clockwise seen from outside.
            PolyfaceHeader box = PolyfaceHeader.New();
            // Corners of the box from (0,0,0) to (2,1,1): indices 0 to 3 are the bottom, and 4 to
            // 7 are the top directly above them.
            DPoint3d[] p = { new DPoint3d(0, 0, 0), new DPoint3d(2, 0, 0), new DPoint3d(2, 1, 0), new DPoint3d(0, 1, 0),
                new DPoint3d(0, 0, 1), new DPoint3d(2, 0, 1), new DPoint3d(2, 1, 1), new DPoint3d(0, 1, 1) };
            // Bottom, top, front, back, left and right faces; the bottom is listed 0,3,2,1 so that
            // it too runs counter-clockwise seen from below.
            foreach (int[] face in new[] { new[] { 0, 3, 2, 1 }, new[] { 4, 5, 6, 7 }, new[] { 0, 1, 5, 4 },
                new[] { 3, 7, 6, 2 }, new[] { 0, 4, 7, 3 }, new[] { 1, 2, 6, 5 } })
                box.AddPolygon(Array.ConvertAll(face, i => p[i]));

            MeshSurfaceEntity entity = MeshSurfaceEntity.Create(new MeshElement(box));

            // The binder's volume property gives 2 x 1 x 1 = 2.
            Assert.Equal(2.0, ECMeshSurfaceEntityBinder.Class.CreateInstance(entity)["MeshSurfaceEntity_Volume"].DoubleValue, 9);
        }

        [Fact]
        public void AStationPointsStationIsItsConstrainedPointsDistanceAlong()
        {
            ConstrainedPointEntity2d constrained = ConstrainedPointEntity2d.Create();
            // The constrained point gets a rule and a distance along of 125.5 before the station
            // point wraps it.
            constrained.RuleHolder.ObjectReference = ConstrainedPointEntity2dRule.Create();
            constrained.DistanceAlong = 125.5;

            StationPoint point = StationPoint.Create(constrained);

            // The binder's Station property gives the same 125.5 as the constrained point's
            // distance along.
            Assert.Equal(125.5, ECStationPointBinder.Class.CreateInstance(point)["StationPoint_Station"].DoubleValue);
        }
    }
}
