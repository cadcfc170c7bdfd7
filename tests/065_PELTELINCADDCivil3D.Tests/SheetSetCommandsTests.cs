/*
 * Exercises the plug-in's sheet-set work end to end: scripted AcadSession input loads the plug-in
 * and runs commands, and the resulting .dst files are then reopened through AcSmSheetSetMgr to
 * check what was written. The extractor and updater components are fetched by ProgId through
 * AcadApplication.GetInterfaceObject, and every fetch runs a fresh NETLOAD first. Each test gets
 * its own WorkFolder, which becomes the process working folder and is deleted on Dispose. The
 * working folder and the environment are process-wide, so parallel test runs are switched off for
 * the whole assembly. MakeProject builds a project folder holding one populated sheet set and one
 * without sheets, and several tests read it.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Acad;
using ACSMCOMPONENTS24Lib;
using PELTELIN.CADD.Civil3D.Core;
using PELTELIN.CADD.Common.Xml;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace PELTELIN.CADD.Civil3D.Tests
{
    /// <summary>The commands CreateSheetSet and UpdateMasterDST typed into acad.exe's dispatch, and the sheet-set
    /// components the connector reaches by ProgId (SheetSetDataExtractor, SheetSetDataUpdater).</summary>
    public class SheetSetCommandsTests : IDisposable
    {
        /// <summary>
        /// xUnit builds a new class instance for every test, so each test gets its own temporary
        /// folder and working directory.
        /// </summary>
        private readonly WorkFolder work = new WorkFolder();
        /// <summary>
        /// Resolved against the test assembly's base directory, so the plug-in dll has to sit in
        /// the test output folder.
        /// </summary>
        private static string Plugin => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PELTELIN.CADD.Civil3D.dll");

        /// <summary>
        /// Restores the previous working folder and then removes the work folder with all its
        /// contents.
        /// </summary>
        public void Dispose() => work.Dispose();

        /// <summary>
        /// Each string becomes one input line because they are joined with "\n"; an empty string
        /// sends an empty response. The test fails if the session recorded a LastError, and the
        /// whole console output is returned so callers can assert on messages.
        /// </summary>
        private static string Run(params string[] lines)
        {
            var output = new StringWriter();
            var session = new AcadSession(new StringReader(string.Join("\n", lines)), output);
            session.Run();
            Assert.Null(session.LastError);
            return output.ToString();
        }

        /// <summary>A component as the connector makes it: by ProgId through the host's application object, the plug-in loaded.</summary>
        private static T Component<T>(string name)
        {
            // Loads the plug-in in a session of its own before the lookup, matching how the
            // connector finds it loaded.
            Run("NETLOAD " + Plugin);
            // The ProgId is the fixed prefix plus the name, so "Extractor" becomes
            // "PELTELIN.CADD.Civil3D.SheetSetDataExtractor". The cast throws if the object does
            // not implement T.
            return (T)new Autodesk.AutoCAD.Interop.AcadApplication().GetInterfaceObject("PELTELIN.CADD.Civil3D.SheetSetData" + name);
        }

        private static List<IAcSmComponent> Children(IAcSmEnumComponent e)
        {
            var list = new List<IAcSmComponent>();
            // Next() returns null after the last component, which ends the loop; an empty
            // enumerator gives an empty list.
            for (var c = e.Next(); c != null; c = e.Next()) list.Add(c);
            return list;
        }

        [Fact]
        public void CreateSheetSet_WritesTheMasterTemplateWithItsSubsets()
        {
            // literalFolder also creates the folder under its literal backslash name, so that
            // existence checks on the Windows path find it. The returned path is the slash-mapped
            // file that a stream opens.
            string file = work.Local(@"C:\e\Projects\222333444455\PELTELIN MASTER SHEET SET TEMPLATE.DST", literalFolder: true);

            Run("NETLOAD " + Plugin, "CreateSheetSet");

            var mgr = new AcSmSheetSetMgr();
            // The database is closed in finally, so a failed assertion does not leave it open for
            // later tests.
            var db = mgr.OpenDatabase(file, true);
            try
            {
                var set = db.GetSheetSet();
                Assert.Equal("PELTELIN2012 Master SheetSet Template", db.GetName());
                Assert.Equal("PELTELIN2012 Master SheetSet Template", set.GetName());
                // The new-sheet location is the project folder that contains the template, not the
                // template file itself.
                Assert.Equal(@"C:\e\Projects\222333444455", set.GetNewSheetLocation().GetFileName());
                Assert.True(set.GetPromptForDwt());
                var subsets = Children(set.GetSheetEnumerator()).Cast<AcSmSubset>().ToList();
                // Checking the count plus the first and last names pins both how many subsets
                // there are and their order.
                Assert.Equal(10, subsets.Count);
                Assert.Equal("Roadway Plans", subsets[0].GetName());
                Assert.Equal("Right of Way Maps", subsets[9].GetName());
                // The subset's new sheets go into the sheet set's folder (Mono writes its separators as "/").
                Assert.Equal(@"C:\e\Projects\222333444455", subsets[0].GetNewSheetLocation().GetFileName().Replace('/', '\\'));
                Assert.False(subsets[0].GetPromptForDwt());
                Assert.Equal(AcSmLockStatusOf(db), ACSMCOMPONENTS25Lib.AcSmLockStatus.AcSmLockStatus_UnLocked);
            }
            finally { mgr.Close(db); }
        }

        private static ACSMCOMPONENTS25Lib.AcSmLockStatus AcSmLockStatusOf(ACSMCOMPONENTS25Lib.AcSmDatabase db) => db.GetLockStatus();

        [Fact]
        public void CreateSheetSet_WithoutTheProjectFolder_WritesNothing()
        {
            // No project folder exists under the work folder here, so the command must write no
            // file at any depth.
            Run("NETLOAD " + Plugin, "CreateSheetSet");

            Assert.Empty(Directory.GetFiles(work.Dir, "*", SearchOption.AllDirectories));
        }

        private string MakeProject()
        {
            string project = Path.Combine(work.Dir, "project");
            // Two sheet sets are made: "roadway" has two subsets and one sheet, and "empty" has
            // one subset and no sheets.
            Directory.CreateDirectory(Path.Combine(project, "roadway"));
            Directory.CreateDirectory(Path.Combine(project, "empty"));
            WorkFolder.MakeSheetSet(Path.Combine(project, "roadway", "roadway.dst"));
            WorkFolder.MakeEmptySheetSet(Path.Combine(project, "empty", "nosheets.dst"));
            return project;
        }

        [Fact]
        public void ExtractProjectData_ReadsSheetSetsWithSheets()
        {
            string project = MakeProject();

            // The extractor scans every sheet set below the project folder and returns them as
            // ECSO_ProjectData.
            ECSO_ProjectData data = Component<ISheetSetDataExtractor>("Extractor").ExtractProjectDataFromAutoCAD(project);

            // The set without sheets is left out.
            var set = Assert.Single(data.SheetSetDataList);
            // The expected value is the set's Name "Roadway" as MakeSheetSet writes it, while the
            // file is roadway.dst.
            Assert.Equal("Roadway", set.FileName);
            // Only Owner carries the sheet-set flag (1). FPID1 carries the sheet flag (2), so the
            // set's bag holds a single entry.
            Assert.Equal("District 5", Assert.Single(set.CustomPropertyBagDataList).Value);
            Assert.Equal(new[] { "Roadway Plans", "Lighting Plans" }, set.SubSetDataList.Select(s => s.SubSetName));
            var sheet = Assert.Single(set.SubSetDataList[0].SheetDataList);
            Assert.Equal("PLAN 1", sheet.SheetName);
            Assert.Equal("1", sheet.SheetNumber);
            Assert.Equal("ROADWAY PLAN", sheet.SheetTitle);
            Assert.Equal("1 ROADWAY PLANS", sheet.SheetLayoutName);
            Assert.Equal("LEON", sheet.County1);
            Assert.Equal("1", sheet.ComponentRefId);
            // The path is built under the drawing's own folder C:\proj\roadway, not under the
            // project folder.
            Assert.Equal(@"C:\proj\roadway\ENG_DATA\01_1_PLANRD1", sheet.PlotFilePath);
        }

        [Fact]
        public void ExtractProjectData_AgainOnTheSameExtractor_StartsTheHighestRevisionAfresh()
        {
            string project = MakeProject();
            string dst = Path.Combine(project, "roadway", "roadway.dst");
            // The sheet gets Revision1 = "3" directly through the store. It must be locked to
            // edit, and Unlock(true) writes the change.
            var db = AcSmHost.SheetSetStore.Open(dst, true);
            db.Lock();
            db.SheetSet.Children[0].Children[0].SetProperty("Revision1", new AcSmHost.SmProperty { Flags = 2, Value = "3" });
            db.Unlock(true);
            AcSmHost.SheetSetStore.Close(db);
            // A second project with an untouched sheet set and therefore no revision.
            string other = Path.Combine(work.Dir, "other");
            Directory.CreateDirectory(Path.Combine(other, "roadway"));
            WorkFolder.MakeSheetSet(Path.Combine(other, "roadway", "roadway.dst"));

            var extractor = Component<ISheetSetDataExtractor>("Extractor");
            // Both calls go to the same extractor instance. A result of 0 after 3 shows that the
            // highest revision is reset on every call rather than carried over.
            Assert.Equal(3, extractor.ExtractProjectDataFromAutoCAD(project).HighestRevisionNumber);
            Assert.Equal(0, extractor.ExtractProjectDataFromAutoCAD(other).HighestRevisionNumber);
        }

        [Fact]
        public void SaveSheetChanges_WritesEditedSheetsAndMovesSheetsBetweenSubsets()
        {
            string project = MakeProject();
            var data = Component<ISheetSetDataExtractor>("Extractor").ExtractProjectDataFromAutoCAD(project);
            var sheet = data.SheetSetDataList[0].SubSetDataList[0].SheetDataList[0];
            sheet.SheetTitle = "TYPICAL SECTION";
            sheet.SheetNumber = "2";
            sheet.County1 = "WAKULLA";
            // AllowPlotting false is expected to come back as DoNotPlot true.
            sheet.AllowPlotting = false;
            // Without NeedsSaving the updater leaves the sheet as it is, as the next test shows.
            sheet.NeedsSaving = true;

            var updater = Component<ISheetSetDataUpdater>("Updater");
            // Field edits are saved first. Then ComponentName is set to the name of the target
            // subset, and saving subset changes moves the sheet there.
            updater.SaveSheetDataChanges(data);
            sheet.ComponentName = "Lighting Plans";
            updater.SaveSheetSubsetChanges(data);

            var mgr = new AcSmSheetSetMgr();
            var db = mgr.OpenDatabase(Path.Combine(project, "roadway", "roadway.dst"), true);
            try
            {
                var subsets = Children(db.GetSheetSet().GetSheetEnumerator()).Cast<AcSmSubset>().ToList();
                // The source subset ends up empty and the target holds the moved sheet with the
                // edits intact.
                Assert.Empty(Children(subsets[0].GetSheetEnumerator()));
                var moved = (AcSmSheet)Assert.Single(Children(subsets[1].GetSheetEnumerator()));
                Assert.Equal("TYPICAL SECTION", moved.GetTitle());
                Assert.Equal("2", moved.GetNumber());
                Assert.True(moved.GetDoNotPlot());
                Assert.Equal("WAKULLA", moved.GetCustomPropertyBag().GetProperty("County1").GetValue());
            }
            finally { mgr.Close(db); }
        }

        [Fact]
        public void SaveSheetDataChanges_LeavesSheetsNotMarkedForSaving()
        {
            string project = MakeProject();
            var data = Component<ISheetSetDataExtractor>("Extractor").ExtractProjectDataFromAutoCAD(project);
            // The sheet is edited but not marked with NeedsSaving.
            data.SheetSetDataList[0].SubSetDataList[0].SheetDataList[0].SheetTitle = "CHANGED";

            Component<ISheetSetDataUpdater>("Updater").SaveSheetDataChanges(data);

            // A fresh extractor reads the file back from disk, so the unchanged title proves
            // nothing was written.
            var again = Component<ISheetSetDataExtractor>("Extractor").ExtractProjectDataFromAutoCAD(project);
            Assert.Equal("ROADWAY PLAN", again.SheetSetDataList[0].SubSetDataList[0].SheetDataList[0].SheetTitle);
        }

        [Fact]
        public void LockDatabase_LocksOnlyAnUnlockedDatabase()
        {
            string file = Path.Combine(work.Dir, "lock.dst");
            WorkFolder.MakeSheetSet(file);
            var mgr = new AcSmSheetSetMgr();
            var db = mgr.OpenDatabase(file, true);
            try
            {
                // A database that is not locked cannot be unlocked, so the call returns false.
                Assert.False(AutoCADDatabaseUtilities.UnlockDatabase(db));
                // Each call returns true only when it changes the lock state, so a second Lock
                // returns false.
                Assert.True(AutoCADDatabaseUtilities.LockDatabase(db));
                Assert.False(AutoCADDatabaseUtilities.LockDatabase(db));
                Assert.True(AutoCADDatabaseUtilities.UnlockDatabase(db));
            }
            finally { mgr.Close(db); }
        }
    }
}
