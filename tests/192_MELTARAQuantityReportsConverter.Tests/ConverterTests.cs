/*
 * Before each test, resets the ustation.exe host and loads the converter add-in from the test
 * output folder. After each test, it disposes the window held in Keyins.mainForm and resets again.
 * Running Open twice shows that every call makes a new visible form and that mainForm points to
 * the latest one.
 */
using System;
using System.IO;
using MELTARAQuantityReportsConverter;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace MELTARAQuantityReportsConverter.Tests
{
    /// <summary>The converter's key-in typed into ustation.exe's dispatch.</summary>
    public class ConverterTests : IDisposable
    {
        private static string AddIn => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MELTARAQuantityReportsConverter.dll");

        public ConverterTests()
        {
            Ustation.Ustation.Reset();
            Ustation.Ustation.Run("mdl load \"" + AddIn + "\"");
        }

        public void Dispose()
        {
            Keyins.mainForm?.Dispose();
            Keyins.mainForm = null;
            Ustation.Ustation.Reset();
        }

        [Fact]
        public void OpenKeyin_ShowsANewWindowEachTimeAndKeepsTheLatest()
        {
            string output = Ustation.Ustation.Run("MELTARAQuantityReportsConverter Open");
            Assert.DoesNotContain("Key-in failed", output);
            MainForm first = Keyins.mainForm;
            Assert.True(first.Visible);

            Ustation.Ustation.Run("MELTARAQuantityReportsConverter Open");
            try
            {
                Assert.NotSame(first, Keyins.mainForm);
                Assert.True(Keyins.mainForm.Visible);
            }
            finally
            {
                // Once mainForm moves to the second window, the first is no longer reachable from
                // Dispose, so the test disposes it here.
                first.Dispose();
            }
        }
    }
}
