using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using Bentley.Host;
using Bentley.Interop.MicroStationDGN;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace PELTELIN.ClearELS.Tests
{
    /// <summary>The add-in loaded once into ustation.exe's dispatch for the whole class: its logger holds the log file
    /// open for the life of the process, so a second load in one process fails (as it would in the host). The add-in
    /// reads its folder from its code base without the leading "/", so the key-ins run from "/".</summary>
    public sealed class ClearElsHost : IDisposable
    {
        private readonly string previousDirectory = Environment.CurrentDirectory;

        public ClearElsHost()
        {
            Ustation.Ustation.Reset();
            Environment.CurrentDirectory = "/";
            Ustation.Ustation.Run("mdl load \"" + Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PELTELIN.ClearELS.dll") + "\"");
        }

        public void Dispose()
        {
            Ustation.Ustation.Reset();
            Environment.CurrentDirectory = previousDirectory;
        }
    }

    /// <summary>The Clear Embedded Line Styles key-ins typed into ustation.exe's dispatch on a design file made for each
    /// test; what the add-in logs is read through a trace listener beside its own.</summary>
    public class ClearElsTests : IClassFixture<ClearElsHost>, IDisposable
    {
        private readonly string dir = Path.Combine(Path.GetTempPath(), "clearels-" + Guid.NewGuid().ToString("N"));
        private static string Settings => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Peltelin.ClearELS.xml");
        private readonly string shipped = File.ReadAllText(Settings);
        private readonly StringWriter log = new StringWriter();
        private readonly TextWriterTraceListener listener;

        public ClearElsTests(ClearElsHost host)
        {
            Directory.CreateDirectory(dir);
            listener = new TextWriterTraceListener(log);
            Trace.Listeners.Add(listener);
            // GEC_A and GEC_B are listed; an element is on GEC_A and one on Other; GEC_B is unused.
            File.WriteAllText(Settings, "<ApplicationData><CustomLineStyles><Level name=\"GEC_A\"/><Level name=\" GEC_B \"/></CustomLineStyles></ApplicationData>");
            Ustation.Ustation.Run("file new \"" + Path.Combine(dir, "clear.dgn") + "\"", "level create GEC_A", "level create GEC_B", "level create Other",
                "active level GEC_A", "place line 0,0 10,0", "active level Other", "place line 0,5 10,5");
        }

        public void Dispose()
        {
            Trace.Listeners.Remove(listener);
            Ustation.Ustation.Run("file close");
            File.WriteAllText(Settings, shipped);
            Directory.Delete(dir, true);
        }

        private string ReadLog()
        {
            Trace.Flush();
            return log.ToString();
        }

        private static string[] Levels(DesignData design)
        {
            return design.Levels.Select(l => l.Name).ToArray();
        }

        [Fact]
        public void Run_MovesListedLevelsInUseOffAndBackThenSaves()
        {
            string output = Ustation.Ustation.Run("ClearELS Run");

            // The add-in's log is under the application data folder.
            Assert.True(File.Exists(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "CADmanage", "Logs", "Peltelin.ClearELS.log")));
            Assert.Contains("FINISHED RUN CLEARELS.", output);
            // Unused line styles are purged, the file compressed and saved while the elements sit on the temporary level.
            Assert.True(output.IndexOf("> delete unused linestyles") < output.IndexOf("> compress"));
            Assert.Contains("Level Count = 1", ReadLog());
            // The elements are back on their levels, the temporary level is gone, and the file on disk says so.
            DesignData saved = DesignFileFormat.Load(Path.Combine(dir, "clear.dgn"));
            Assert.Equal(new[] { "Default", "GEC_A", "GEC_B", "Other" }, Levels(saved));
            Assert.Equal(new[] { "GEC_A", "Other" }, saved.Models[0].Elements.Select(e => e.Level).ToArray());
            Assert.Equal(Levels(saved), Levels(HostRuntime.ActiveDesign));
        }

        [Fact]
        public void Run_WithoutTheLevelListLogsTheFailureAndChangesNothing()
        {
            File.Delete(Settings);

            string output = Ustation.Ustation.Run("ClearELS Run");

            Assert.DoesNotContain("FINISHED RUN CLEARELS.", output);
            Assert.DoesNotContain("> filedesign", output);
            Assert.Contains("EXCEPTION - RunClearELS", ReadLog());
            Assert.Equal(new[] { "Default", "GEC_A", "GEC_B", "Other" }, Levels(HostRuntime.ActiveDesign));
        }

        /// <summary>Attaches a saved design file to the active model, shown or not.</summary>
        private string Attach(bool displayed)
        {
            string reference = Path.Combine(dir, "ref.dgn");
            DesignFileFormat.Save(DesignData.CreateNew(reference), reference);
            Point3d zero = new Point3d();
            Attachment attachment = new ApplicationClass().ActiveModelReference.Attachments.Add(reference, "Default", "Survey", "", ref zero, ref zero);
            attachment.DisplayFlag = displayed;
            return reference;
        }

        [Fact]
        public void Reattach_RecordsTheShownAttachmentThenStopsAtTheNativeClipCall()
        {
            string reference = Attach(true);

            string output = Ustation.Ustation.Run("ClearELS Reattach");

            // The attachment's settings are read; the host's native reference-file call is not to be had here.
            string log = ReadLog();
            Assert.Contains("Valid Attachment: Processing", log);
            Assert.Contains("attachName: " + reference, log);
            Assert.Contains("logicalName: Survey", log);
            Assert.Contains("EXCEPTION - ReattachClearELS", log);
            Assert.DoesNotContain("FINISHED REATT CLEARELS", output);
            Assert.Equal(1, new ApplicationClass().ActiveModelReference.Attachments.Count);
        }

        [Fact]
        public void Reattach_PassesOverHiddenAttachmentsThenPurgesCompressesAndSaves()
        {
            Attach(false);

            string output = Ustation.Ustation.Run("ClearELS Reattach");

            Assert.DoesNotContain("Valid Attachment", ReadLog());
            Assert.Contains("> update all", output);
            Assert.Contains("> delete unused linestyles", output);
            Assert.Contains("Design file saved: " + Path.Combine(dir, "clear.dgn"), output);
            Assert.Contains("FINISHED REATT CLEARELS", output);
        }
    }
}
