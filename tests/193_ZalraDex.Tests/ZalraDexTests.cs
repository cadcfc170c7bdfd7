using System;
using System.IO;
using Ustation;
using Xunit;
using ZalraDex;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace ZalraDex.Tests
{
    /// <summary>The points add-in in ustation.exe's dispatch. Its window is WPF, which Mono lacks: the tests call the
    /// methods behind the window's buttons.</summary>
    public class ZalraDexTests : IDisposable
    {
        private readonly string dir = Path.Combine(Path.GetTempPath(), "zalradex-" + Guid.NewGuid().ToString("N"));

        public ZalraDexTests()
        {
            Directory.CreateDirectory(dir);
            Ustation.Ustation.Reset();
            Ustation.Ustation.Run("file new \"" + Path.Combine(dir, "survey.dgn") + "\"", "place line 0,0 10,0");
        }

        public void Dispose()
        {
            Ustation.Ustation.Reset();
            Directory.Delete(dir, true);
        }

        /// <summary>mdl load registers the Open/Close key-ins; Open reaches the WPF window, which cannot open here.</summary>
        [Fact]
        public void LoadRegistersTheKeyinsAndOpenReachesTheWindow()
        {
            string output = Ustation.Ustation.Run("mdl load \"" + Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ZalraDex.dll") + "\"",
                "ZalraDex Open");
            Assert.Contains("Loaded ZalraDexApp (ZalraDex.ZalraDexApp, 2 key-ins)", output);
            Assert.Contains("Key-in failed", output);
        }

        /// <summary>Read Points: the control feature list beside the add-in is read; a design file holding no civil or
        /// survey model gives no points.</summary>
        [Fact]
        public void ReadPointsReadsTheFeatureListAndFindsNoPointsInAPlainFile()
        {
            Methods.SOLRIMEXGetPoints();
            Assert.True(Globals.readSurveyCodes);
            Assert.Contains("ControlPoint", Globals.SurveyFeatureNames);
            Assert.Empty(Globals.pointsList);
        }

        /// <summary>Report's work-set folder: a nested work set (no document-management folder) is the folder named by
        /// _USTN_WORKSETROOT; an undefined root gives none.</summary>
        [Fact]
        public void WorkSetFolderComesFromTheWorkSetRoot()
        {
            Assert.True(Methods.CheckifPW());
            Assert.False(Globals.isPW);
            Assert.False(Methods.GetWorkSet());
            Ustation.Ustation.Run("define _USTN_WORKSETROOT " + dir + Path.DirectorySeparatorChar);
            Assert.True(Methods.GetWorkSet());
        }
    }
}
