/*
 * Exercises the WinForms controls of the UI controls library: a navigation button, the property
 * grid and its category panels, a typed editor, check boxes, the grid property editor and a tool
 * strip. TestGridController stands in for the application behind the grid editor: it hands back
 * the instance it receives and records the rows it is told were selected. Culvert builds a small
 * EC class and instance for several tests. PumpUntil runs the message loop so that timer-driven
 * updates happen before the asserts, and Descendants walks child controls to reach inner parts.
 * Test parallelization is off for the assembly, so tests that show forms and pump messages run one
 * at a time.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Bentley.EC.Presentation.View;
using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.UI;
using Bentley.ECSystem.Session;
using Bentley.RalmeNo.Objects;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Bentley.RalmeNo.UI.Controls.Tests
{
    /// <summary>What the application behind a grid editor answers: the classes and instances of the object added.</summary>
    public sealed class TestGridController : IECGridPropertyEditorController
    {
        /// <summary>
        /// Holds every row index passed to OnRowSelected, in order and with repeats; the tests read
        /// it to see which rows the editor selected.
        /// </summary>
        public readonly List<int> SelectedRows = new List<int>();

        public event ObjectSpaceChangedHandler ObjectSpaceChanged;
        public event EventHandler UndoRedoFinished;

        public IObjectSpace ActiveObjectSpace { get { return null; } }

        /// <summary>
        /// Casts the object to IECInstance, so any other object throws InvalidCastException. The
        /// instance's class becomes the only grid class and the instance is the only instance.
        /// GetObject maps back the same way, returning the instance itself.
        /// </summary>
        public IECInstance GetPropertiesForECGrid(object ecObject, IList<IECClass> ecClassList, out ECInstanceList allInstances)
        {
            IECInstance instance = (IECInstance)ecObject;
            ecClassList.Add(instance.ClassDefinition);
            allInstances = new ECInstanceList { instance };
            return instance;
        }

        public object GetObject(IECInstance instance) { return instance; }
        /// <summary>
        /// Every property is reported as read-write, both here and in FilterProperty, so no column
        /// is hidden or locked by the controller.
        /// </summary>
        public PresentationFilterReturnValue ShouldDisplayProperty(IECPropertyValue propertyValue, ECInstanceListSet instanceListSet) { return PresentationFilterReturnValue.ReadWrite; }
        public PresentationFilterReturnValue FilterProperty(string requestor, string controlType, string propertyEnabler, string category, string stateFileName, IECPropertyValue propertyValue, ECInstanceListSet instanceListSet) { return PresentationFilterReturnValue.ReadWrite; }
        public ECSession GetECSession() { return null; }
        /// <summary>
        /// This is the only callback with an effect; the other handlers below do nothing or return
        /// a fixed value.
        /// </summary>
        public void OnRowSelected(int index) { SelectedRows.Add(index); }
        public void OnColumnLayoutChanged() { }
        public void OnRenameColumn(string oldColumnName, string newColumnName) { }
        public void OnColumnMenuRequested(object sender, MenuEventArgs e) { }
        public void OnInteractiveSelectionClick(string columnName, LightweightInstance instance) { }
        public bool OnActiveDeactivateRuleClick() { return true; }
        public void OnPaste(object[] copiedObjects) { }
        public IECInstance OnNewItemSelected() { return null; }
        public void OnGridItemsReloaded() { }
        public void DeleteItems(List<object> items) { }
        public void OnInstantUpdatesClick(bool instantUpdates, IList<ECInstanceList> allInstances, IList<bool> parentInstanceIsDirty) { }
        public void ShutDownController() { }
    }

    public class UIControlsTests
    {
        /// <summary>A culvert with a name (no category) and a length in the Geometry category.</summary>
        private static IECInstance Culvert()
        {
            ECClass ecClass = new ECClass("Culvert");
            ecClass.Add(new ECProperty("Name", ECObjects.ECObjects.StringType));
            ecClass.Add(new ECProperty("Length", ECObjects.ECObjects.DoubleType));
            // Only Length gets a category. Name has none, and the categorised collection test
            // expects it in a "Miscellaneous" panel.
            ECPropertyPane.SetCategory(ecClass["Length"], ECPropertyPane.CreateCategory("Geometry", "Geometry", "", 0, true));
            IECInstance instance = ecClass.CreateInstance();
            instance["Name"].StringValue = "C1";
            // The native double 12.5 is expected to show as the text "12.5" in both grids.
            instance["Length"].NativeValue = 12.5;
            return instance;
        }

        /// <summary>Runs the message loop until the condition holds (timers fire), at most ten seconds.</summary>
        private static void PumpUntil(Func<bool> done)
        {
            Stopwatch watch = Stopwatch.StartNew();
            // The loop stops when done() holds or after 10000 ms. It does not throw on timeout, so
            // a timeout shows up as a failing assert after the call.
            while (!done() && watch.ElapsedMilliseconds < 10000)
            {
                Application.DoEvents();
                // The 10 ms sleep keeps the loop from spinning the CPU between batches of
                // messages.
                System.Threading.Thread.Sleep(10);
            }
        }

        /// <summary>
        /// Depth-first in pre-order: each matching child is yielded before its own descendants, and
        /// the starting control itself is never included.
        /// </summary>
        private static IEnumerable<T> Descendants<T>(Control control) where T : Control
        {
            foreach (Control child in control.Controls)
            {
                if (child is T)
                    yield return (T)child;
                foreach (T found in Descendants<T>(child))
                    yield return found;
            }
        }

        [Fact]
        public void NavigationButton_StyleSetsButtonsSizeAndDefaultThatEnterRaises()
        {
            using (NavigationButton button = new NavigationButton())
            {
                // The default is 24x48. ButtonNextBackCancel is expected to make it 24x72, and
                // switching to horizontal swaps it to 72x24.
                Assert.Equal(new Size(24, 48), button.Size);
                button.ButtonStyle = ButtonStyle.ButtonNextBackCancel;
                Assert.Equal(new Size(24, 72), button.Size);
                Assert.Equal(ButtonFunction.ButtonNext, button.DefaultAction);
                button.DefaultAction = ButtonFunction.ButtonApply;
                // Setting ButtonApply under this style is expected not to take effect:
                // DefaultAction stays ButtonNext.
                Assert.Equal(ButtonFunction.ButtonNext, button.DefaultAction);
                button.ButtonOrientation = ButtonOrientation.ButtonHorizontal;
                Assert.Equal(new Size(72, 24), button.Size);

                ButtonFunction? clicked = null;
                button.ButtonClick += (s, e) => clicked = e.ButtonFunction;
                // PerformClick is expected to raise ButtonClick carrying the default action,
                // ButtonNext.
                button.PerformClick();
                Assert.Equal(ButtonFunction.ButtonNext, clicked);
            }
        }

        [Fact]
        public void PropertyGrid_ShowsInstanceRowsAndRelaysSelection()
        {
            IECInstance culvert = Culvert();
            using (Form form = new Form())
            using (PropertyGrid grid = new PropertyGrid())
            {
                form.Controls.Add(grid);
                int sizeChanges = 0;
                // Counts NaturalSizeChange events; one ShowECInstance call is expected to raise it
                // exactly once.
                grid.NaturalSizeChange += (s, e) => sizeChanges++;
                IECPropertyValue selected = null;
                grid.PropertySelectedChanged += (s, e) => selected = e.PropertyValue;
                form.Show();

                grid.ShowECInstance(culvert);

                // ShowECInstance is expected to leave the instance with a non-empty InstanceId.
                Assert.False(string.IsNullOrEmpty(culvert.InstanceId));
                // The rows live in the one ECPropertyPane inside the grid. Column 1 holds the
                // values, Name then Length, as strings.
                DataGridView rows = Descendants<ECPropertyPane>(grid).Single().Grid;
                Assert.Equal(new[] { "C1", "12.5" }, rows.Rows.Cast<DataGridViewRow>().Select(r => (string)r.Cells[1].Value).ToArray());
                Assert.Equal(1, sizeChanges);
                Assert.True(grid.NaturalSize.Height > 0);

                // Moving the current cell to the Length row is expected to raise
                // PropertySelectedChanged with that row's property value and instance.
                rows.CurrentCell = rows.Rows[1].Cells[1];
                Assert.Same(culvert, selected.Instance);
                Assert.Equal("Length", selected.Property.Name);
                form.Close();
            }
        }

        [Fact]
        public void CategorisedCollection_OnePanelACategoryThatCollapses()
        {
            using (Form form = new Form())
            using (CatagorisedECControlCollection collection = new CatagorisedECControlCollection(null, null))
            {
                form.Controls.Add(collection);
                form.Show();
                collection.ShowECInstance(Culvert());
                // The panels are expected only after messages are pumped, so the test waits until
                // two expanded panels exist.
                PumpUntil(() => collection.GetExpandedPanels().Count == 2);

                // The uncategorised Name is expected under "Miscellaneous", listed before
                // "Geometry".
                Assert.Equal(new[] { "Miscellaneous", "Geometry" }, collection.GetExpandedPanels().ToArray());
                // Collapsing moves the panel from the expanded list to the collapsed one.
                collection.CollapsePanel("Geometry");
                Assert.Equal(new[] { "Geometry" }, collection.GetCollapsedPanels().ToArray());
                form.Close();
            }
        }

        [Fact]
        public void ECTypeEditorControl_ShowsValueAndWritesTypedText()
        {
            IECInstance culvert = Culvert();
            using (Form form = new Form())
            {
                ECTypeEditorControl editor = new ECTypeEditorControl(culvert["Name"]);
                form.Controls.Add(editor);
                form.Show();
                Assert.Equal("C1", editor.TextBox.Text);

                editor.TextBox.Text = "C2";
                // ValidateChildren runs the child controls' validation, and the typed "C2" is
                // expected to be written back to the instance then.
                form.ValidateChildren();

                Assert.Equal("C2", culvert["Name"].StringValue);
                form.Close();
            }
        }

        [Fact]
        public void ECCheckBoxControl_BoxesShowTheValueAndFollowAToggleOfAnother()
        {
            // Locked is backed by this local. Its setter stores the value and calls
            // OnECPropertyValueChanged, so every control bound to the property can refresh. gate
            // is assigned before any setter runs, so it is set when the lambda needs it.
            bool locked = false;
            IECInstance gate = null;
            LightweightClass gateClass = new LightweightClass("Gate");
            gateClass.Add(new LightweightProperty("Locked", new LightweightBooleanType((d, p, i, v) => locked,
                (d, p, i, v, value) => { locked = value; gate.OnECPropertyValueChanged(v); }), null));
            // Inspected always reads true, its setter drops the value, and the property is
            // read-only.
            gateClass.Add(new LightweightProperty("Inspected", new LightweightBooleanType((d, p, i, v) => true, (d, p, i, v, value) => { }), null) { IsReadOnly = true });
            gate = gateClass.CreateInstance(new object());

            using (ECCheckBoxControl inspected = new ECCheckBoxControl(gate["Inspected"]))
            using (ECCheckBoxControl first = new ECCheckBoxControl(gate["Locked"]))
            using (ECCheckBoxControl second = new ECCheckBoxControl(gate["Locked"]))
            {
                Assert.True(inspected.Checked);
                // Checking first writes through the setter, and second is expected to follow
                // through the change notification, with no form shown.
                first.Checked = true;
                Assert.True(locked);
                Assert.True(second.Checked);
            }
        }

        [Fact]
        public void ECGridPropertyEditor_AddedItemBecomesARowThatIsSelected()
        {
            IECInstance culvert = Culvert();
            TestGridController controller = new TestGridController();
            using (Form form = new Form())
            using (ECGridPropertyEditor editor = new ECGridPropertyEditor(controller, ECGridPropertyEditor.ToolButtonFlags.All))
            {
                form.Controls.Add(editor);
                form.Show();
                editor.AddItem(culvert);
                // Waits until the row exists and the controller has been told of a selection; both
                // are expected only after messages are pumped.
                PumpUntil(() => editor.GetRowCount() == 1 && controller.SelectedRows.Count > 0);

                Assert.Equal(1, editor.GetRowCount());
                int length = editor.GetColIndexFromName("Length");
                Assert.Equal("12.5", editor.GetValueAtRowCol(0, length));
                // Distinct lets repeated reports pass; row 0 is the only row expected.
                Assert.Equal(new[] { 0 }, controller.SelectedRows.Distinct().ToArray());

                // After Name is hidden, Length is expected to be the only visible column.
                editor.HideColumns(new List<string> { "Name" });
                Assert.Equal(new[] { "Length" }, editor.GetVisibleColumns().ToArray());
                form.Close();
            }
        }

        [Fact]
        public void ECGridPropertyEditor_CopyInAPlainGridCopiesNothing()
        {
            using (ECGridPropertyEditor editor = new ECGridPropertyEditor(new TestGridController(), ECGridPropertyEditor.ToolButtonFlags.All))
            {
                // A plain grid: one column and one row are added directly, with no EC instance
                // behind them.
                editor.AddColumn("Name", DataGridViewSelectionMode.FullRowSelect);
                editor.AddRow("C1", "C1");
                ToolStrip toolbar = Descendants<ToolStrip>(editor).First();

                // Copy is enabled, yet Paste stays disabled after the click, so nothing was copied
                // from a row without an instance.
                Assert.True(toolbar.Items["toolStripButtonCopy"].Enabled);
                toolbar.Items["toolStripButtonCopy"].PerformClick();
                Assert.False(toolbar.Items["toolStripButtonPaste"].Enabled);
            }
        }

        [Fact]
        public void CivilToolBoxToolStrip_BorderFreeRendererWithoutVisualStyles()
        {
            using (CivilToolBoxToolStrip strip = new CivilToolBoxToolStrip())
            {
                string renderer = strip.Renderer.GetType().Name;
                // The expected renderer depends on the machine's setting: with visual styles on, a
                // renderer other than CivilToolStripRenderer is expected; with them off,
                // CivilToolStripRenderer itself.
                if (ToolStripManager.VisualStylesEnabled)
                    Assert.NotEqual("CivilToolStripRenderer", renderer);
                else
                    Assert.Equal("CivilToolStripRenderer", renderer);
            }
        }
    }
}
