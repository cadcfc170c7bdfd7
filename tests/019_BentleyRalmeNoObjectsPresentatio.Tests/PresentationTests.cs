/*
 * Tests of the presentation library with host services supplied through the service manager. They
 * cover key-in actions in context menus, category folders in navigation trees, relationship
 * instances of navigation nodes, the class browser control, and the size check that decides
 * whether a manipulator is drawn. HostServices registers its services in its static constructor,
 * and each test that needs them calls HostServices.Register first. The tests then read and write
 * the command filter and the input recorder directly. Moq mocks supply the object spaces,
 * viewports and factories.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.GeometryNET;
using Bentley.RalmeNo;
using Bentley.RalmeNo.CadSystem;
using Bentley.RalmeNo.Graphics;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Presentation;
using Bentley.RalmeNo.Objects.Presentation.Impl;
using Moq;
using Xunit;

namespace Bentley.RalmeNo.Objects.Presentation.Tests
{
    /// <summary>
    /// The host services the presentation library asks the service manager for (registered once per process, as the
    /// host does): the command filter knows the commands of the loaded applications, the input manager records the
    /// key-ins it is sent.
    /// </summary>
    internal static class HostServices
    {
        /// <summary>
        /// Answers the command check from its own case-insensitive set and acts as its own loader.
        /// Tests add the commands they expect to be offered.
        /// </summary>
        internal sealed class CommandFilterService : ICommandFilter, IServiceLoader<ICommandFilter>
        {
            public readonly HashSet<string> Available = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
            public bool CommandAvailable(string keyIn) { return Available.Contains(keyIn); }
            public ICommandFilter LoadService() { return this; }
        }

        internal sealed class InputService : IInputManager, IServiceLoader<IInputManager>
        {
            public readonly List<string> Queued = new List<string>();
            /// <summary>
            /// Synchronous and asynchronous key-ins go to the same list, so a test can check the
            /// text sent whichever path an action takes. Journalled key-ins are not recorded.
            /// </summary>
            public void SendKeyin(string keyin, InputQueuePosition position) { Queued.Add(keyin); }
            public void SendKeyinAsync(string keyin, InputQueuePosition position) { Queued.Add(keyin); }
            public void JournalKeyin(string keyin) { }
            public IButtonEvent CursorPoint { get { return null; } }
            public IInputManager LoadService() { return this; }
        }

        /// <summary>
        /// Wraps an object that is not its own loader, so that object can still be registered as a
        /// service.
        /// </summary>
        private sealed class Loader<T> : IServiceLoader<T> where T : class
        {
            private readonly T m_service;
            public Loader(T service) { m_service = service; }
            public T LoadService() { return m_service; }
        }

        internal static readonly CommandFilterService Filter = new CommandFilterService();
        internal static readonly InputService Input = new InputService();

        /// <summary>
        /// Runs once, before the first use of any static member of the class.
        /// </summary>
        static HostServices()
        {
            ServiceManager.Instance.RegisterService<ICommandFilter>(Filter);
            ServiceManager.Instance.RegisterService<IInputManager>(Input);
            var agendas = new Mock<IObjectAgendaFactory>();
            // The lambda form of Returns creates a fresh agenda mock on every call.
            agendas.Setup(f => f.GetNewObjectAgenda()).Returns(() => new Mock<IObjectAgenda>().Object);
            ServiceManager.Instance.RegisterService<IObjectAgendaFactory>(new Loader<IObjectAgendaFactory>(agendas.Object));
            ServiceManager.Instance.RegisterService<ISessionManager>(new Loader<ISessionManager>(new Mock<ISessionManager>().Object));
        }

        /// <summary>
        /// Has no body. Calling it is enough to make the static constructor register the services
        /// before the test continues.
        /// </summary>
        internal static void Register() { }
    }

    /// <summary>A key of an object outside the object space (no instance id to pass on).</summary>
    internal sealed class OutsideKey : ObjectKey
    {
    }

    public class InPlaceKeyInActionTests
    {
        [Fact]
        public void ChosenMenuEntrySendsItsKeyInToTheHost()
        {
            HostServices.Register();
            // The filter must know the action's command, or its availability drops to NoWhere, as
            // the next test shows.
            HostServices.Filter.Available.Add("CIVIL EDIT ELEMENT");
            var action = new InPlaceKeyInAction("CIVIL EDIT ELEMENT", "Edit", null, new OutsideKey(), "Edit");
            action.DelayDispose = true;
            action.Availability = InPlaceActionAvailability.AllRMBMenus;

            Assert.Equal(InPlaceActionAvailability.AllRMBMenus, action.Availability);
            action.OnMenuClick();

            // The key-in is queued with a trailing space after the command.
            Assert.Contains("CIVIL EDIT ELEMENT ", HostServices.Input.Queued);
        }

        [Fact]
        public void CommandTheFilterLacksIsOfferedNowhere()
        {
            HostServices.Register();
            var action = new InPlaceKeyInAction("CIVIL UNLOADED COMMAND", "Other", null, new OutsideKey(), "Other");
            action.Availability = InPlaceActionAvailability.Everywhere;

            // The requested Everywhere is replaced by NoWhere because the filter does not list
            // this command.
            Assert.Equal(InPlaceActionAvailability.NoWhere, action.Availability);
        }
    }

    public class CategoryNodeTests
    {
        /// <summary>
        /// Root of a test navigation tree over the given object space, with no tree id and no
        /// checkboxes.
        /// </summary>
        private sealed class TreeRoot : RootNavObject
        {
            public TreeRoot(IObjectSpace objectSpace) { Initialize(objectSpace, "Roads", "RoadsTree"); }
            public override string GetName() { return "Roads"; }
            public override string RootName { get { return "RoadsTree"; } }
            public override string TreeId { get { return null; } }
            public override RootNavObjectCheckboxSupport CheckboxSupport { get { return RootNavObjectCheckboxSupport.None; } }
        }

        private class Alignments { }

        /// <summary>
        /// The mocked object space reports every object as read-only or writable according to the
        /// flag. The folder is found or created under a new root.
        /// </summary>
        private static CategoryNavObject Folder(bool readOnly, string icon)
        {
            var objectSpace = new Mock<IObjectSpace>();
            objectSpace.Setup(o => o.IsReadOnly(It.IsAny<object>())).Returns(readOnly);
            var root = new TreeRoot(objectSpace.Object);
            return CategoryNavObject.FindOrCreate(typeof(Alignments), "Alignments", icon, null, root);
        }

        private static List<Action> Actions(CategoryNavObject node)
        {
            // GetActionList is an explicit interface member, hence the cast. It appends the node's
            // actions to the list passed in.
            var actions = new List<Action>();
            ((IActionGenerator)node).GetActionList(node, actions);
            return actions;
        }

        [Fact]
        public void RenameIsOfferedOnWritableFolderWithRenameAction()
        {
            CategoryNavObject folder = Folder(false, "Alignment");
            // A writable folder offers no actions until a RenameAction is set.
            Assert.Empty(Actions(folder));

            // The delegate may change the proposed name through ref and returns whether to accept
            // it. This one trims whitespace.
            folder.RenameAction = delegate (CategoryNavObject node, ref string newName) { newName = newName.Trim(); return true; };
            Action rename = Actions(folder).Single();
            Assert.Equal("RENAME", rename.ActionName);
            Assert.True(rename.IsEnabled);

            // SetName runs the delegate, so the stored name is the trimmed "Main line".
            folder.SetName("  Main line ");
            Assert.Equal("Main line", folder.GetName());
        }

        [Fact]
        public void ReadOnlyFolderOffersNoRenameAndDeclinedRenameKeepsName()
        {
            CategoryNavObject folder = Folder(true, "Corridor");
            folder.RenameAction = delegate (CategoryNavObject node, ref string newName) { return false; };

            // A read-only folder offers no rename action, even with a delegate set.
            Assert.Empty(Actions(folder));
            // The delegate refuses, so the folder keeps the name it was created with,
            // "Alignments".
            folder.SetName("Other");
            Assert.Equal("Alignments", folder.GetName());
        }
    }

    public class NodeRelationshipTests
    {
        private sealed class Node : NavObject
        {
            private readonly IEnumerable m_selection;
            public Node(IObjectSpace objectSpace, params NavObject[] selection) { Initialize(objectSpace, "Node", null, "RoadsTree", null); m_selection = selection; }
            public override string GetName() { return "Node"; }
            /// <summary>
            /// Returns the nodes given at construction only when selection children are asked for,
            /// and an empty array for any other kind.
            /// </summary>
            public override IEnumerable GetChildren(ChildrenType childrenType) { return childrenType == ChildrenType.Selection ? m_selection : new NavObject[0]; }
        }

        [Fact]
        public void LoadedSelectionLinkIsASelectionLinkTheNodeContains()
        {
            HostServices.Register();
            var factory = new Mock<IPresentationIECInstanceFactory>();
            // With CallBase set, the mocked instance runs the real base-class code, so
            // relationship lookups work on it.
            factory.Setup(f => f.CreatePresentationInstance(It.IsAny<PresentationLightweightClass>(), It.IsAny<object>()))
                .Returns((PresentationLightweightClass c, object data) => new Mock<PresentationLightweightInstanceBase>(c, data) { CallBase = true }.Object);
            var provider = new Mock<IHandlerProvider>();
            provider.Setup(p => p.PresentationIECInstanceFactory).Returns(factory.Object);
            // The handler manager gets the recording input service and the provider whose factory
            // builds presentation instances.
            ObjectHandlerManager.Instance.Initialize(HostServices.Input, provider.Object, null, new Mock<ISessionManager>().Object, null, null);
            var objectSpace = new Mock<IObjectSpace>().Object;
            var node = new Node(objectSpace, new Node(objectSpace));
            ObjectHandlerManager.Instance.IsPresentationInstance(node.ECInstance); // the first query builds the presentation schema

            IECRelationshipInstanceCollection links = ((PresentationLightweightInstanceBase)node.ECInstance).GetRelationshipInstances();
            // Single fails unless the node's one selection child yields exactly one relationship
            // instance.
            IECRelationshipInstance link = links.Cast<IECRelationshipInstance>().Single();

            Assert.Equal("SelectionNodeToNavObject", link.ClassDefinition.Name);
            Assert.True(links.Contains(link));
        }
    }

    public class NavigatorControlTests
    {
        public class Alignment { }

        /// <summary>
        /// Searches depth-first for the first TreeView among nested child controls and returns null
        /// when there is none.
        /// </summary>
        private static TreeView Tree(Control control)
        {
            foreach (Control child in control.Controls)
            {
                TreeView tree = child as TreeView ?? Tree(child);
                if (null != tree)
                    return tree;
            }
            return null;
        }

        [Fact]
        public void BrowserTreeListsTheClassesItIsAskedFor()
        {
            HostServices.Register();
            // The class creates Alignment objects through the given factory. The mocked object
            // space offers its schema and maps the Alignment type to this class.
            var alignmentClass = ModelLightweightClass.Create<Alignment>("Alignment", () => new Alignment());
            var schema = new ECSchema("CivilModel", 1, 0, "cm");
            schema.AddClass(alignmentClass);
            var objectSpace = new Mock<IObjectSpace>();
            objectSpace.Setup(o => o.Schemas).Returns(new IECSchema[] { schema });
            objectSpace.Setup(o => o.GetECClass(typeof(Alignment))).Returns(alignmentClass);

            using (var form = new Form())
            {
                // The options ask for Alignment and Corridor by class. The schema holds only
                // Alignment, and the single root shows just that class node.
                var browser = new NavigatorControl(objectSpace.Object, "ByClass Alignment:Corridor");
                form.Controls.Add(browser);
                // The tree is read only after the form holding the control has been shown.
                form.Show();

                TreeNode root = Tree(browser).Nodes.Cast<TreeNode>().Single();
                TreeNode classNode = root.Nodes.Cast<TreeNode>().Single();
                Assert.Equal("Alignment", classNode.Text);
                Assert.Equal(System.Drawing.Color.Black, classNode.ForeColor);
            }
        }

        [Fact]
        public void KeywordWithoutValueAtTheEndOfTheOptionsIsIgnored()
        {
            HostServices.Register();
            var alignmentClass = ModelLightweightClass.Create<Alignment>("Alignment", () => new Alignment());
            var schema = new ECSchema("CivilModel", 1, 0, "cm");
            schema.AddClass(alignmentClass);
            var objectSpace = new Mock<IObjectSpace>();
            objectSpace.Setup(o => o.Schemas).Returns(new IECSchema[] { schema });
            objectSpace.Setup(o => o.GetECClass(typeof(Alignment))).Returns(alignmentClass);

            using (var form = new Form())
            {
                // "id" is the last word and has no value after it, so it is skipped and the
                // Alignment class is still listed.
                var browser = new NavigatorControl(objectSpace.Object, "ByClass Alignment id");
                form.Controls.Add(browser);
                form.Show();

                TreeNode root = Tree(browser).Nodes.Cast<TreeNode>().Single();
                Assert.Equal("Alignment", root.Nodes.Cast<TreeNode>().Single().Text);
            }
        }
    }

    public class ManipulatorContextTests
    {
        private static DRange3d Range(double x0, double y0, double x1, double y1)
        {
            return DRange3d.FromPoints(new DPoint3d(x0, y0, 0), new DPoint3d(x1, y1, 0));
        }

        [Fact]
        public void ManipulatorShowsOnlyWhenItsRangeIsLargeEnoughInTheView()
        {
            // The viewport spans 0 to 1000 in x and y, and its 0.1 scale turns units into pixels.
            var view = new Mock<IViewport>();
            view.Setup(v => v.ViewRange).Returns(Range(0, 0, 1000, 1000));
            view.Setup(v => v.Scale).Returns(new DPoint3d(0.1, 0.1, 1));
            // Only the part of a range inside the view counts. Clipped that way, 990..2000 becomes
            // 10 by 10 units, which is 1 by 1 pixel and far below the 50-pixel diagonal.
            var context = new ManipulatorContext(ManipulatorDrawPurpose.Draw, new Mock<IManipulatorUtils>().Object, view.Object);

            // 400 by 300 units are 40 by 30 pixels: a diagonal of 50, the least size shown.
            Assert.True(context.IsRangeValid(Range(0, 0, 400, 300)));
            // 24 by 32 pixels (40) are too small, but enough for a perpendicular manipulator (half the size).
            Assert.False(context.IsRangeValid(Range(0, 0, 240, 320)));
            // A diagonal of 40 pixels clears half of 50, which is 25.
            Assert.True(context.IsRangeValidForPerpendicularManipulator(Range(0, 0, 240, 320)));
            // Only the part inside the view counts.
            Assert.False(context.IsRangeValid(Range(990, 990, 2000, 2000)));
        }
    }
}
