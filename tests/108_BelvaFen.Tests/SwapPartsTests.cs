/*
 * Builds a drawing holding named part lists, opens it in a scripted host session and runs
 * SwapParts. A ModalDriver handler then reads and changes the form's combo boxes before pressing
 * OK or Cancel. The first test checks that lists, families and sizes come out sorted, that only
 * the families of each domain are offered, and that OK stores the choices in the static fields of
 * Commands. The second checks which list is chosen when there are three, that choosing another
 * list refreshes the pipe sizes, and that Cancel sets the dialog result.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Acad;
using Autodesk.AutoCAD.DatabaseServices;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace BelvaFen.Tests
{
    /// <summary>The SwapParts command typed into acad.exe's dispatch on a drawing whose part lists are made for each test.</summary>
    public class SwapPartsTests : IDisposable
    {
        /// <summary>
        /// A per-instance folder, removed with its contents on Dispose.
        /// </summary>
        private readonly string dir = Path.Combine(Path.GetTempPath(), "swapparts-" + Guid.NewGuid().ToString("N"));
        private static string Plugin => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BelvaFen.dll");

        public SwapPartsTests() { Directory.CreateDirectory(dir); }

        public void Dispose() => Directory.Delete(dir, true);

        /// <summary>A drawing holding the named part lists; each has a concrete and a PVC pipe family and an inlet and
        /// a manhole structure family, their sizes named after the list.</summary>
        private string Drawing(params string[] lists)
        {
            string path = Path.Combine(dir, "network.dwg");
            using (var db = new Database(true, true))
            using (var tr = db.TransactionManager.StartTransaction())
            {
                // The part lists hang under one key of the named objects dictionary, with one
                // sub-dictionary of families per list.
                var nod = (DBDictionary)tr.GetObject(db.NamedObjectsDictionaryId, OpenMode.ForWrite);
                var all = new DBDictionary();
                nod.SetAt("AECC_PART_LISTS", all);
                foreach (string list in lists)
                {
                    var families = new DBDictionary();
                    all.SetAt(list, families);
                    // The local function captures this iteration's list and families, so each
                    // family is stored under the current list.
                    void Family(string name, string domain, params string[] sizes) =>
                        families.SetAt(name, new Xrecord { Data = new ResultBuffer(new[] { new TypedValue(1, domain) }
                            .Concat(sizes.Select(s => new TypedValue(300, list + " " + s))).ToArray()) });
                    Family("PVC Pipe", "Pipe", "8 in");
                    // Sizes are added as 24 then 18; the form shows them sorted, 18 first.
                    Family("Concrete Pipe", "Pipe", "24 in", "18 in");
                    Family("Manholes", "Structure", "4 ft");
                    Family("Inlets", "Structure", "Type C", "Type A");
                }
                tr.Commit();
                db.SaveAs(path, DwgVersion.Current);
            }
            return path;
        }

        private static T F<T>(Form f, string name) => ModalDriver.Field<T>(f, name);

        private static string[] Items(Form f, string combo) => F<ComboBox>(f, combo).Items.Cast<object>().Select(o => o.ToString()).ToArray();

        private static void Run(string drawing, ModalDriver driver)
        {
            using (driver)
            {
                // Lines run in order: load the plugin, open the drawing, then the command, whose
                // form the driver handles.
                var session = new AcadSession(new StringReader(string.Join("\n", "NETLOAD \"" + Plugin + "\"", "OPEN \"" + drawing + "\"", "SwapParts")), new StringWriter());
                session.Run();
                Assert.Null(session.LastError);
            }
        }

        [Fact]
        public void SwapParts_ListsThePartListsFamiliesAndSizesAndOkStoresTheChoices()
        {
            string[] lists = null, pipeFamilies = null, pipes = null, structureFamilies = null, structures = null;
            Run(Drawing("Storm", "Sanitary", "Culverts", "Ditches", "Alt"), new ModalDriver().On<SwapPartsForm>(f =>
            {
                lists = Items(f, "cmbPartList");
                pipeFamilies = Items(f, "cmbPipePartFamily");
                pipes = Items(f, "cmbPipe");
                structureFamilies = Items(f, "cmbStructurePartFamily");
                // Choosing a family refreshes the structure sizes, so they are read after it.
                F<ComboBox>(f, "cmbStructurePartFamily").SelectedItem = "Manholes";
                structures = Items(f, "cmbStructure");
                F<Button>(f, "btnOk").PerformClick();
            }));

            Assert.Equal(new[] { "Alt", "Culverts", "Ditches", "Sanitary", "Storm" }, lists);
            Assert.Equal(new[] { "Concrete Pipe", "PVC Pipe" }, pipeFamilies);
            // Sorted, the lists are Alt, Culverts, Ditches, Sanitary, Storm, and the fourth is
            // Sanitary.
            Assert.Equal(new[] { "Sanitary 18 in", "Sanitary 24 in" }, pipes);         // the fourth list is chosen
            Assert.Equal(new[] { "Inlets", "Manholes" }, structureFamilies);
            Assert.Equal(new[] { "Sanitary 4 ft" }, structures);
            // After OK the static fields hold what the form showed.
            Assert.Equal("Sanitary", Commands.g_sPartListName);
            Assert.Equal("Concrete Pipe", Commands.g_sPipePartFamilyName);
            Assert.Equal("Sanitary 18 in", Commands.g_sPipeName);
            Assert.Equal("Manholes", Commands.g_sStructurePartFamilyName);
            Assert.Equal("Sanitary 4 ft", Commands.g_sStructureName);
        }

        [Fact]
        public void SwapParts_ThreeListsKeepTheFirstAndAnotherListRefreshesTheSizes()
        {
            string first = null;
            string[] pipes = null;
            DialogResult result = DialogResult.None;
            Run(Drawing("Storm", "Sanitary", "Culverts"), new ModalDriver().On<SwapPartsForm>(f =>
            {
                // Read before any change, to see which list the form picked by itself.
                first = F<ComboBox>(f, "cmbPartList").Text;
                F<ComboBox>(f, "cmbPartList").SelectedItem = "Storm";
                pipes = Items(f, "cmbPipe");
                F<Button>(f, "btnCancel").PerformClick();
                // Read after the click, once Cancel has set it.
                result = f.DialogResult;
            }));

            // With three lists, sorted as Culverts, Sanitary, Storm, the first is shown.
            Assert.Equal("Culverts", first);
            // Choosing Storm refreshed the pipe sizes to Storm's own, sorted.
            Assert.Equal(new[] { "Storm 18 in", "Storm 24 in" }, pipes);
            Assert.Equal(DialogResult.Cancel, result);
        }
    }
}
