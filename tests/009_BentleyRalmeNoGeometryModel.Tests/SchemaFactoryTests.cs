using System;
using System.Linq;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo;
using Bentley.RalmeNo.DomainModel;
using Bentley.RalmeNo.GeometryModel;
using Bentley.RalmeNo.GeometryModel.EC;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Xunit;

namespace GeometryModel.Tests
{
    // The geometry model as the domain model manager loads it: its loader, found among the plug-ins as the extension of
    // the terrain filter model, builds its schemas after the civil, filter group and terrain filter models.
    public class SchemaFactoryTests
    {
        public SchemaFactoryTests()
        {
            PlugInManager.Instance.LocatePlugInClassesInAssemblies(AppDomain.CurrentDomain.BaseDirectory, "Bentley.RalmeNo.*.dll");
            CivilModelLoader.GetInstance().Load(true);
        }

        [Fact]
        public void LoadingTheCivilModelBuildsTheGeometrySchemasWithEachGroupAndItsRelationships()
        {
            string[] loaded = DomainModelLoader.AllLoadedSchemas.Select(s => s.Name).ToArray();
            string[] geometry = GeometryModelLoader.GetInstance().Schemas.Select(s => s.Name).ToArray();
            Assert.Equal(new[] { "LW_Geometry", "LW_Geometry_ContentManagement", "LW_ModelDetailing", "LW_MX" }, geometry);
            Assert.Equal(geometry, loaded.Skip(Array.IndexOf(loaded, "LW_DTMFilterGroups") + 1));

            IECSchema schema = GeometryModelLoader.GetInstance().Schemas.First();
            string[] names = schema.GetClasses().Select(c => c.Name).ToArray();
            // One class of each group AddDomainClasses adds by name, each registered once.
            foreach (string name in new[] { "GeometricModel", "SpeedTable", "SpeedTableRule", "SuperElevationSectionNamedEntity",
                "SuperTransitionEntity", "CantEntity", "CantRule", "SightVisibilitySectionNamedEntity", "KeyStationListEntity",
                "KeyStationListRule", "DTMSlopeTraceComponent", "DTMPondAnalysisComponent", "DTMEntityBySelectedElementsSource", "BaseCorridorRule" })
                Assert.Single(names, name);
            // Option properties the binders build and add to their classes.
            Assert.NotNull(schema["BaseDTMEntityDeltaRule"]["DeltaMethod"]);
            Assert.NotNull(schema["RuledSurfaceByProjectingLinEnt3dSlopeRule"]["EndDistanceMethod"]);
            // The base and the rule relationships, added after the classes.
            foreach (string name in new[] { "GeometricSpace__GeometricEntity", "SpeedTable__SpeedSection", "CantEntity__CantStationPoint",
                "SuperElevation__SuperElevationRule", "DTMSlopeTraceComponent__GeometryAspect" })
                Assert.IsAssignableFrom<IECRelationshipClass>(schema[name]);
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

            Assert.Equal(304.8, equation.EquivalentStation, 9);
            Assert.Equal(6.096, equation.Length, 9);
            Assert.Equal(30.48, equation.PIPositionX, 9);
            Assert.Equal(60.96, equation.PIPositionY, 9);
            Assert.Equal(3.048, equation.PIPositionZ, 9);
        }
    }
}
