using System;
using System.IO;
using System.Windows.Forms;
using Bentley.DgnPlatformNET;
using Bentley.Host;
using Bentley.RalmeNo;
using Ustation;
using Xunit;

namespace Bentley.RalmeNo.Tests
{
    // Everything that prints through the host stand-in's output, run one at a time.
    [Collection("host output")]
    public class HostTests : IDisposable
    {
        private readonly StringWriter output = new StringWriter();
        private readonly TextWriter saved;

        public HostTests()
        {
            saved = HostRuntime.Out;
            HostRuntime.Out = output;
        }

        public void Dispose()
        {
            HostRuntime.Out = saved;
        }

        [Fact]
        public void ACallBackThatThrowsIsLoggedOnceAndGivesItsFallbackValue()
        {
            int cleanups = 0;
            Func<int> failing = () => { throw new InvalidOperationException("station out of range"); };

            int first = ExceptionManager.Instance.ManagedCallBack(failing, () => cleanups++, -1);
            int second = ExceptionManager.Instance.ManagedCallBack(failing, () => cleanups++, -2, "Second attempt failed");
            int fine = ExceptionManager.Instance.ManagedCallBack(() => 7, () => cleanups++, -3);

            Assert.Equal(new[] { -1, -2, 7 }, new[] { first, second, fine });
            // Three calls but only two cleanups: the cleanup action ran for each failing call and
            // not for the one that returned 7.
            Assert.Equal(2, cleanups);
            string text = output.ToString();
            // The first is written to a log file whose path goes to the message center; the repeat only shows its message.
            string logLine = Array.Find(text.Split('\n'), l => l.Contains("Exception Logged to "));
            Assert.NotNull(logLine);
            // The log path is the rest of the line after the marker; Trim drops the trailing
            // carriage return on Windows line ends.
            string logFile = logLine.Substring(logLine.IndexOf("Exception Logged to ") + "Exception Logged to ".Length).Trim();
            Assert.Contains("station out of range", File.ReadAllText(logFile));
            // Both calls fail with the same exception message, yet only one line carries the log
            // marker.
            Assert.Single(text.Split('\n'), l => l.Contains("Exception Logged to "));
            Assert.Contains("[Error] Second attempt failed", text);
        }

        [Fact]
        public void InDebugModeTheDialogLetsTheUserContinueOrAbort()
        {
            ExceptionManager manager = ExceptionManager.Instance;
            manager.ForceDebugMode();
            try
            {
                // Only the box for the first failure is answered OK, so the first call continues
                // with its fallback and the second is cancelled.
                using (ModalDriver driver = new ModalDriver().OnMessageBox(text => text.Contains("first failure") ? DialogResult.OK : DialogResult.Cancel))
                {
                    manager.ForceDisplayNextDebugWarningDialog();
                    int continued = manager.ManagedCallBack<int>(() => { throw new InvalidOperationException("first failure"); }, null, -1);
                    Assert.Equal(-1, continued);

                    // Cancel in the dialog ends the callback: the exception goes on to the caller.
                    InvalidOperationException aborted = Assert.Throws<InvalidOperationException>(() =>
                        manager.ManagedCallBack<int>(() => { throw new InvalidOperationException("second failure"); }, null, -2));
                    Assert.Equal("second failure", aborted.Message);
                    // One box for each failing call, and the first one's text carries the
                    // debug-only note.
                    Assert.Equal(2, driver.Messages.Count);
                    Assert.Contains("This dialog box is displayed in DEBUG mode only.", driver.Messages[0]);
                }
            }
            finally
            {
                // ExceptionManager.Instance is shared by every test, so release mode is restored
                // even when an assertion fails.
                manager.ForceReleaseMode();
            }
            Assert.True(!manager.InDebugMode);
        }

        [Fact]
        public void AVoidCallBackRunsItsMethodAndSwallowsTheFailure()
        {
            bool ran = false;
            ExceptionManager.Instance.ManagedVoidCallBack(() => { ran = true; });
            // The Guid makes this message unlike any other failure's, so the log-path check below
            // does not hinge on whether an equal failure was already logged.
            ExceptionManager.Instance.ManagedVoidCallBack(() => { throw new ArgumentException("bad alignment " + Guid.NewGuid()); });

            // ran is already true when the call returns, so the method runs before
            // ManagedVoidCallBack returns.
            Assert.True(ran);
            Assert.Contains("Exception Logged to ", output.ToString());
        }

        [Fact]
        public void TheLoggerIndentsEachBlockAndMarksItsFirstLine()
        {
            Logger logger = new Logger("Civil.Test");

            logger.Log("start");
            logger.Indent();
            logger.Log("child {0}", 1);
            logger.Log("child {0}", 2);
            logger.Unindent();
            logger.LogObject("value", 42);

            // Carriage returns are stripped first so the expected strings match on Windows line
            // ends; only lines from this logger are kept.
            string[] lines = Array.FindAll(output.ToString().Replace("\r", "").Split('\n'), l => l.StartsWith("[Civil.Test]"));
            // A "+" marks the first line at each indent level and "|" the lines after it; after
            // Unindent, "value" continues the outer block with "|". LogObject writes the name, the
            // value in brackets and its type, followed by a trailing space.
            Assert.Equal(new[]
            {
                "[Civil.Test] LOG_DEBUG + start",
                "[Civil.Test] LOG_DEBUG     + child 1",
                "[Civil.Test] LOG_DEBUG     | child 2",
                "[Civil.Test] LOG_DEBUG | value: [42] System.Int32 ",
            }, lines);
        }

        [Fact]
        public void ADesignFileOpensAtTheNamedModel()
        {
            // A fresh temporary path for each run, deleted in the finally block.
            string path = Path.Combine(Path.GetTempPath(), "002-" + Guid.NewGuid() + ".dgn");
            DesignData design = DesignData.CreateNew(path);
            design.AddModel("Profile");
            DesignFileFormat.Save(design, path);
            try
            {
                DgnFileOwner owner = ApplicationHelper.OpenDGNFile(null, path, "Profile");

                Assert.NotNull(owner);
                Assert.Equal("Profile", ModelName(ApplicationHelper.GetModelByName(owner.DgnFile, "Profile")));
                // The file also has a model named "Default", reached here through the default
                // model id.
                Assert.Equal("Default", ModelName(ApplicationHelper.GetModelById(owner.DgnFile, owner.DgnFile.DefaultModelId)));
                // An unknown model name gives null rather than throwing.
                Assert.Null(ApplicationHelper.GetModelByName(owner.DgnFile, "Plan"));
            }
            finally
            {
                File.Delete(path);
            }
        }

        // The stand-in's native handle of a model is a GC handle of its ModelData.
        private static string ModelName(DgnModelRef model)
        {
            // A zero handle would make FromIntPtr throw, so a model with no native handle fails
            // the test instead of giving a name.
            return ((ModelData)System.Runtime.InteropServices.GCHandle.FromIntPtr(model.GetNative()).Target).Name;
        }

        [Fact]
        public void TheMessageBoxGivesBackTheButtonPressed()
        {
            using (ModalDriver driver = new ModalDriver().OnMessageBox(text => DialogResult.No))
            {
                NotificationManager.MessageBoxValue answer = NotificationManager.OpenMessageBox(
                    NotificationManager.MessageBoxType.YesNo, "Delete the corridor?", NotificationManager.MessageBoxIconType.Question);

                Assert.Equal(NotificationManager.MessageBoxValue.No, answer);
                // Messages holds just the box's text, without its title.
                Assert.Equal(new[] { "Delete the corridor?" }, driver.Messages);
            }
            // The box's text is also printed to the host output, after a "[MessageBox]" prefix.
            Assert.Contains("[MessageBox] Delete the corridor?", output.ToString());
        }
    }
}
