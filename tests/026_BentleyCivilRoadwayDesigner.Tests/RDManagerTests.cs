/*
 * Tests RDManager, which forwards roadway designer calls to a registered implementation.
 * TestDesigner is that implementation: it answers InitializeTransition and EditTransition with
 * marked strings and throws NotSupportedException from every other member. TestDesignerLoader,
 * marked with RDLoader, creates a TestDesigner and registers it in its constructor. The test has
 * the plug-in manager locate the loader class, reads RDManager.Instance, and checks that calls
 * come back through TestDesigner and that a second registration does not replace the first.
 */
using System;
using System.Collections.Generic;
using Bentley.Civil.RoadwayDesigner;
using Bentley.GeometryNET;
using Bentley.RalmeNo;
using Bentley.RalmeNo.Objects;
using Xunit;

namespace Bentley.Civil.RoadwayDesigner.Tests
{
    /// <summary>A roadway designer that marks the transitions it initialises and edits (the rest is not used here).</summary>
    public class TestDesigner : RoadwayDesigner
    {
        /// <summary>
        /// Members the test does not use throw NotSupportedException, so any call the manager
        /// forwards to them fails the test at once.
        /// </summary>
        public override void DisplayTemplatePreview(IntPtr hWnd, String templateXmlFragment, Boolean isImperialUnits) { throw new NotSupportedException(); }
        public override void ShowSuperElevationDiagram(IntPtr hWnd, String templateXmlFragment, Boolean displayMaxSpeed, Double maxSpeed) { throw new NotSupportedException(); }
        /// <summary>
        /// Prefixes the fragment, so "&lt;Transition/&gt;" becomes
        /// "&lt;Initialized&gt;&lt;Transition/&gt;".
        /// </summary>
        public override String InitializeTransition(String transitionXmlFragment) { return "<Initialized>" + transitionXmlFragment; }
        public override String EditTransition(String transitionXmlFragment, String startStn, String stopStn) { return transitionXmlFragment + "@" + startStn + "-" + stopStn; }
        public override void PopulateCrossSectionViews() { throw new NotSupportedException(); }
        public override String GetActiveTemplate(String templateLibrary) { throw new NotSupportedException(); }
        public override String ShowEditTemplate(String templateXmlFragmentstring, String templateLibrary) { throw new NotSupportedException(); }
        public override String ShowOHLEditStructure(String templateXmlFragmentstring, String templateLibrary) { throw new NotSupportedException(); }
        public override String UpgradeTemplate(String templateXmlFragment, Boolean isImperialUnits, Boolean bUseDisplayPoints, Boolean bOHLStructure) { throw new NotSupportedException(); }
        public override Boolean CalculateTemplateSolutions(String templateXmlFragmentIn, ref String templateXmlFragmentOut, Bentley.GeometryNET.DSegment3d lineSeg, Boolean isImperialUnits, Boolean bUseDisplayPoints) { throw new NotSupportedException(); }
        public override String ConvertTemplate(String templateXmlFragment, Boolean isImperialUnits) { throw new NotSupportedException(); }
        public override Boolean GetActiveStation(Int32 index, String entityID, ref Double station) { throw new NotSupportedException(); }
        public override Boolean SetActiveStation(Int32 index, Double station) { throw new NotSupportedException(); }
        public override void SetActiveStation(Double station) { throw new NotSupportedException(); }
        public override ActiveCorridor GetActiveCorridor(IObjectSpace objectSpace, ObjectKey planSpace, String xml) { throw new NotSupportedException(); }
        public override Double DisplayCrossectioninView(CrossSectionDisplay crossSectionDisplay, Int32 viewIndex) { throw new NotSupportedException(); }
        public override void UpdateCrossSectionView(Int32 viewIndex) { throw new NotSupportedException(); }
        public override CrossSection CurrentCrossSection { get { throw new NotSupportedException(); } }
        public override void LocateDXSstationViaDatapoint(Int32 viewIndex, Double station) { throw new NotSupportedException(); }
        public override void SetGlobalCorridorSettings(Int32 intervalMultiplier, Boolean includeHorizontalCardinalPoints, Boolean includeVerticalCardinalPoints, Boolean includeExternalControlPoints, Boolean densifyHorizontalCurves, Boolean densifyVerticalCurves, Double dHorizontalChordHeightTol, Double dVerticalChordHeightTol, Boolean bStationLock, Boolean displayMeshes, Boolean includeNullPoints, Double dDegreeOfCurveLength, Boolean enablePerpendicularTemplateDrops) { throw new NotSupportedException(); }
        public override TemplatePointData GetTemplatePointData { get { throw new NotSupportedException(); } }
        public override Double ComputeCantByIndex(String alignmentName, Int32 index) { throw new NotSupportedException(); }
        public override void Clear() { throw new NotSupportedException(); }
        public override String GetDmsPath(String fileName) { throw new NotSupportedException(); }
        public override void ActivateDescartes() { throw new NotSupportedException(); }
        public override void ActivateSue() { throw new NotSupportedException(); }
        public override void InitializeCorridorClassifications(String inputClassificationFile) { throw new NotSupportedException(); }
        public override void ProcessTemplateLibraryClassifications(String inputClassificationFile, String templateLibraryFile) { throw new NotSupportedException(); }
        public override void GetSurfaceEntityClassifications(String surfaceEntityName, ref List<string> outClassifications) { throw new NotSupportedException(); }    }

    /// <summary>The plug-in the roadway designer manager loads: it registers its implementation as it is made.</summary>
    [RDLoader]
    public class TestDesignerLoader
    {
        /// <summary>
        /// Static, so the test can reach the instance made by whatever constructs the loader; it
        /// stays null until a loader is built.
        /// </summary>
        public static TestDesigner Registered;

        public TestDesignerLoader()
        {
            // Assigned before registration, so Registered and the registered implementation are
            // the same object.
            Registered = new TestDesigner();
            RDManager.Instance.RegisterRDImplementation(Registered);
        }
    }

    public class RDManagerTests
    {
        [Fact]
        public void ManagerLoadsThePlugInAndForwardsToItsImplementation()
        {
            // The loader class is located before Instance is read. A non-null Registered
            // afterwards shows that the loader's constructor has run.
            PlugInManager.Instance.LocatePlugInClasses(new[] { typeof(TestDesignerLoader) });
            RDManager manager = RDManager.Instance;
            Assert.NotNull(TestDesignerLoader.Registered);
            Assert.Equal("<Initialized><Transition/>", manager.InitializeTransition("<Transition/>"));
            Assert.Equal("<T/>@0+00-1+00", manager.EditTransition("<T/>", "0+00", "1+00"));

            // The first registration stays: a later one is ignored.
            manager.RegisterRDImplementation(new OtherDesigner());
            // "x" still gets TestDesigner's prefix rather than OtherDesigner's "other", which
            // shows the first registration was kept.
            Assert.Equal("<Initialized>x", manager.InitializeTransition("x"));
        }

        /// <summary>
        /// Derives from TestDesigner so that only InitializeTransition differs; a result of "other"
        /// would mean it had replaced the first implementation.
        /// </summary>
        private sealed class OtherDesigner : TestDesigner
        {
            public override String InitializeTransition(String transitionXmlFragment) { return "other"; }
        }
    }
}
