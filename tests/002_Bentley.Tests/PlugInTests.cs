/*
 * Drives the process-wide plug-in manager through test attribute kinds and classes. Each test
 * first locates candidate classes, either by scanning assemblies on a search path or from an
 * explicit type list. It then loads instances of the classes marked with one attribute kind. The
 * loads can filter on the active product, on an attribute property's value or on an item of a
 * list-valued property. A class whose constructor is private comes back through its static
 * GetInstance.
 */
using System;
using System.IO;
using System.Linq;
using Bentley.RalmeNo;
using Xunit;

namespace Bentley.RalmeNo.Tests
{
    // Plug-in kinds of their own, so each test finds only its classes in the shared PlugInManager.
    [AttributeUsage(AttributeTargets.Class)]
    public class ToolPlugInAttribute : CivilPlugInAttribute
    {
        /// <summary>
        /// Together with ProductName from the base attribute, the category lets one plug-in kind be
        /// filtered both by a property and by product.
        /// </summary>
        public string Category { get; set; }
    }

    [AttributeUsage(AttributeTargets.Class)]
    public class StylePlugInAttribute : CivilPlugInAttribute
    {
        // Matched by value, as the manager compares.
        public Type Target { get; set; }

        /// <summary>
        /// Searched only when a query names AlsoFor: ThinProfileStyle lists Corridor here, yet a
        /// Target query for Corridor finds nothing.
        /// </summary>
        public Type[] AlsoFor { get; set; }
    }

    public class Alignment
    {
    }

    public class Profile
    {
    }

    public class Corridor
    {
    }

    [StylePlugIn(Target = typeof(Alignment))]
    public class AlignmentStyle
    {
    }

    [StylePlugIn(Target = typeof(Profile), AlsoFor = new[] { typeof(Corridor) })]
    public class ThinProfileStyle
    {
    }

    [StylePlugIn(Target = typeof(Profile))]
    public class BoldProfileStyle
    {
    }

    [AttributeUsage(AttributeTargets.Class)]
    public class ReportPlugInAttribute : CivilPlugInAttribute
    {
    }

    [ToolPlugIn(Category = "Draw")]
    public class DrawTool
    {
    }

    [ToolPlugIn(Category = "Edit", ProductName = "Roads")]
    public class RoadEditTool
    {
    }

    /// <summary>
    /// Its product is Bridges, so with Roads active the first test expects it to be left out.
    /// DrawTool, which names no product, is kept.
    /// </summary>
    [ToolPlugIn(Category = "Edit", ProductName = "Bridges")]
    public class BridgeEditTool
    {
    }

    // No public parameterless constructor: built through its static GetInstance.
    [ReportPlugIn]
    public class SingletonReport
    {
        /// <summary>
        /// The single instance; the last test checks that the manager returns this very object
        /// rather than a new one.
        /// </summary>
        public static readonly SingletonReport Only = new SingletonReport();

        private SingletonReport()
        {
        }

        public static SingletonReport GetInstance()
        {
            return Only;
        }
    }

    // Plug-ins are logged through the host's output, which the host tests capture: run with them, one at a time.
    [Collection("host output")]
    public class PlugInTests
    {
        /// <summary>
        /// The folder holding the test assembly, so a search path that includes it finds
        /// 002_Bentley.Tests.dll.
        /// </summary>
        private static string TestFolder
        {
            get { return Path.GetDirectoryName(typeof(PlugInTests).Assembly.Location); }
        }

        [Fact]
        public void PlugInsFoundInAssembliesOfThePathAreBuiltForTheActiveProduct()
        {
            PlugInManager manager = PlugInManager.Instance;
            manager.SetActiveProduct("Roads");
            // The first folder of the semicolon-separated path does not exist; the test expects it
            // to be passed over and the classes to be found in the second folder.
            manager.LocatePlugInClassesInAssemblies("/no/such/folder;" + TestFolder, "002_Bentley.Tests.dll");

            object[] tools = manager.LoadPlugInClasses(typeof(ToolPlugInAttribute));

            // Sorted so that the check does not depend on load order.
            Assert.Equal(new[] { "DrawTool", "RoadEditTool" }, tools.Select(t => t.GetType().Name).OrderBy(n => n));
            PluginAssembly assembly = new PluginAssembly(typeof(PlugInTests).Assembly.GetName());
            Assert.True(manager.PlugInExists(assembly, typeof(ToolPlugInAttribute)));
            Assert.Equal("Roads", manager.ActiveProduct);
        }

        [Fact]
        public void APlugInIsChosenByAnAttributePropertyAndTwoMatchesGiveNone()
        {
            PlugInManager manager = PlugInManager.Instance;
            // PlugInTests has no StylePlugIn attribute and is expected to be ignored by every
            // style query below.
            manager.LocatePlugInClasses(new[] { typeof(AlignmentStyle), typeof(ThinProfileStyle), typeof(BoldProfileStyle), typeof(PlugInTests) });

            Assert.IsType<AlignmentStyle>(manager.LoadPlugInClass(typeof(StylePlugInAttribute), "Target", typeof(Alignment)));
            Assert.Empty(manager.LoadPlugInClasses(typeof(StylePlugInAttribute), "Target", typeof(Corridor)));
            // Two styles target Profile: the list form returns both, while the single form returns
            // null rather than picking one.
            Assert.Equal(2, manager.LoadPlugInClasses(typeof(StylePlugInAttribute), "Target", typeof(Profile)).Length);
            Assert.Null(manager.LoadPlugInClass(typeof(StylePlugInAttribute), "Target", typeof(Profile)));
            // A list-valued property matches when any of its items is the value.
            Assert.IsType<ThinProfileStyle>(manager.LoadPlugInClass(typeof(StylePlugInAttribute), "AlsoFor", typeof(Corridor)));
        }

        [Fact]
        public void AnEqualStringBuiltAtRunTimeChoosesThePlugIn()
        {
            PlugInManager manager = PlugInManager.Instance;
            manager.LocatePlugInClasses(new[] { typeof(DrawTool) });

            // This string is a separate instance from the literal in DrawTool's attribute, so a
            // match shows that the property is compared by value, not by reference.
            string category = new string("Draw".ToCharArray());

            Assert.IsType<DrawTool>(Assert.Single(manager.LoadPlugInClasses(typeof(ToolPlugInAttribute), "Category", category)));
        }

        [Fact]
        public void AClassWithoutAPublicConstructorIsBuiltThroughGetInstance()
        {
            PlugInManager manager = PlugInManager.Instance;
            manager.LocatePlugInClasses(new[] { typeof(SingletonReport) });

            object[] reports = manager.LoadPlugInClasses(typeof(ReportPlugInAttribute));

            Assert.Same(SingletonReport.Only, Assert.Single(reports));
        }
    }
}
