using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Acad;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace SheetSetOrganizerCore.Tests
{
    public class OrganizerTests : IDisposable
    {
        private readonly Organizer organizer = new Organizer();

        public void Dispose() => organizer.Dispose();

        [Fact]
        public void OpenProject_ListsSheetSetsAndSubsets()
        {
            using (var driver = organizer.Open())
            {
                var list = ModalDriver.Field<ListView>(organizer.Form, "listViewDSTFiles");
                Assert.Equal(new[] { "Roadway" }, list.Items.Cast<ListViewItem>().Select(i => i.Text));
                Assert.Contains(driver.Messages, m => m.Contains("Successfully Loaded"));
            }
        }
    }
}
