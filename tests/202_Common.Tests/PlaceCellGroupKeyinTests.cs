using System;
using System.IO;
using System.Linq;
using Bentley.Host;
using Xunit;

namespace Common.Tests
{
    /// <summary>
    /// 202's add-in (PlaceCellGroupORD) loaded into ustation.exe and its DrawCellGroup key-in typed into the host's
    /// dispatch: cells placed along a line from the placement parameters the key-in carries (XML), on a cell library
    /// and pay-item databases made for each test.
    /// </summary>
    public class PlaceCellGroupKeyinTests : IDisposable
    {
        private readonly string dir = Path.Combine(Path.GetTempPath(), "placecellgroup-" + Guid.NewGuid().ToString("N"));
        private static string AddIn => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PlaceCellGroupORD.dll");

        public PlaceCellGroupKeyinTests()
        {
            Directory.CreateDirectory(dir);
            // The add-in saves its user settings on each change; a file left by an earlier run would set them here.
            // (Mono keeps it in <local application data>/<company>/<test assembly>_…/user.config).
            string store = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData);
            if (Directory.Exists(store))
                foreach (string company in Directory.GetDirectories(store))
                    foreach (string folder in Directory.GetDirectories(company, "202_Common.Tests*"))
                        File.Delete(Path.Combine(folder, "user.config"));
            File.WriteAllText(Path.Combine(dir, "payitemdb.xml"), "<PayitemDatabase><Category Title=\"Poles\"><PayItem><Attributes><Id>0649 21 10</Id><Description>POLE</Description><Block>Pole</Block></Attributes></PayItem></Category></PayitemDatabase>");
            File.WriteAllText(Path.Combine(dir, "AECMERGE.XML"), "<PayItemReference><PayItem><PayItemID><ID>0649 21 10</ID></PayItemID><PayItemDescription>POLE</PayItemDescription><UnitOfMeasure units=\"EA\" /></PayItem></PayItemReference>");
            Ustation.Ustation.Reset();
            Ustation.Ustation.Run("file new \"" + Path.Combine(dir, "poles.cel") + "\"", "model create Pole", "place line -0.5,0 0.5,0", "file save",
                "file new \"" + Path.Combine(dir, "site.dgn") + "\"", "place line 0,0 100,0",
                "attach library \"" + Path.Combine(dir, "poles.cel") + "\"",
                "mdl load \"" + AddIn + "\"");
            // Mono's settings provider saves the settings not yet read as empty and reads them back so, on the first
            // change: the cell justification (which the window reads when it opens) is read before the key-in.
            Type settings = AppDomain.CurrentDomain.GetAssemblies().Single(a => a.GetName().Name == "PlaceCellGroupORD").GetType("PlaceBlockGroup.Properties.Settings");
            Assert.Equal("Center Cell", settings.GetProperty("userJustificationCell").GetValue(settings.GetProperty("Default").GetValue(null)));
        }

        public void Dispose()
        {
            Ustation.Ustation.Reset();
            Directory.Delete(dir, true);
        }

        private string Params(long elementId, string spacingStyle, double spacing, double offset, double pointY, string angleType = "Relative")
        {
            return "<DrawCellGroup><GraphicGroup>7</GraphicGroup><ElementId>" + elementId + "</ElementId><ViewIndex>1</ViewIndex>" +
                "<PointX>50</PointX><PointY>" + pointY + "</PointY><PointZ>0</PointZ><BeginBuffer>10</BeginBuffer><Spacing>" + spacing + "</Spacing>" +
                "<SpacingStyle>" + spacingStyle + "</SpacingStyle><CenterCell>Pole</CenterCell><CenterOffset>" + offset + "</CenterOffset>" +
                "<SelectedAlignment /><AssocAlignment>false</AssocAlignment><CenterDisplayMember>0649 21 10</CenterDisplayMember>" +
                "<PayItemDatabaseLocation>" + Path.Combine(dir, "payitemdb.xml") + "</PayItemDatabaseLocation>" +
                "<AECMergeDatabaseLocation>" + Path.Combine(dir, "AECMERGE.XML") + "</AECMergeDatabaseLocation><AngleType>" + angleType + "</AngleType></DrawCellGroup>";
        }

        private static ElementData[] Cells()
        {
            return HostRuntime.ActiveModel.Elements.Where(e => e.Type == "Cell").ToArray();
        }

        /// <summary>Increment spacing places the center cell every spacing from the begin buffer to the buffer before
        /// the end, set off by the offset to the side of the picked point, in the key-in's graphic group.</summary>
        [Fact]
        public void DrawCellGroup_PlacesCellsAtTheSpacingOnThePickedSide()
        {
            long line = HostRuntime.ActiveModel.Elements.Single(e => e.Type == "Line").Id;
            string output = Ustation.Ustation.Run("PlaceCellGroupORD DrawCellGroup " + Params(line, "Increment", 20, 5, -3));

            Assert.DoesNotContain("Key-in failed", output);
            double uor = HostRuntime.ActiveModel.UorPerMaster;
            Assert.Equal(new[] { "10,-5", "30,-5", "50,-5", "70,-5", "90,-5" },
                Cells().Select(c => Math.Round(c.Points[0].X / uor, 3) + "," + Math.Round(c.Points[0].Y / uor, 3)));
            Assert.All(Cells(), c => Assert.Equal("7", c.Values["graphicGroup"]));
        }

        /// <summary>Once places one cell at the element's point nearest the picked point; an element id that names no
        /// element places nothing.</summary>
        [Fact]
        public void DrawCellGroup_OncePlacesOneCellAndAnUnknownElementNone()
        {
            long line = HostRuntime.ActiveModel.Elements.Single(e => e.Type == "Line").Id;
            Ustation.Ustation.Run("PlaceCellGroupORD DrawCellGroup " + Params(line + 1000, "Once", 20, 5, 3));
            Assert.Empty(Cells());

            Ustation.Ustation.Run("PlaceCellGroupORD DrawCellGroup " + Params(line, "Once", 20, 5, 3));
            double uor = HostRuntime.ActiveModel.UorPerMaster;
            ElementData cell = Assert.Single(Cells());
            Assert.Equal(50, cell.Points[0].X / uor, 3);
            Assert.Equal(5, cell.Points[0].Y / uor, 3);
        }

        /// <summary>Each vertex of a line string gets a cell turned along the string there (relative angle); end points
        /// places one the begin buffer in from each end, turned across the element (perpendicular angle).</summary>
        [Fact]
        public void DrawCellGroup_VertexAndEndPointStylesFollowTheElement()
        {
            Ustation.Ustation.Run("place linestring 0,10 30,10 30,50");
            long lineString = HostRuntime.ActiveModel.Elements.Single(e => e.Type == "LineString").Id;
            double uor = HostRuntime.ActiveModel.UorPerMaster;

            Ustation.Ustation.Run("PlaceCellGroupORD DrawCellGroup " + Params(lineString, "Each Vertex", 20, 0, 0));
            Assert.Equal(new[] { "0,10,0", "30,10,0", "30,50,90" },
                Cells().Select(c => Math.Round(c.Points[0].X / uor, 3) + "," + Math.Round(c.Points[0].Y / uor, 3) + "," + Math.Round(c.Number("angle"), 3)));

            foreach (ElementData cell in Cells())
                HostRuntime.ActiveModel.Elements.Remove(cell);
            Ustation.Ustation.Run("PlaceCellGroupORD DrawCellGroup " + Params(lineString, "End Points", 20, 0, 0, "Perpendicular"));
            Assert.Equal(new[] { "10,10", "30,40" },
                Cells().Select(c => Math.Round(c.Points[0].X / uor, 3) + "," + Math.Round(c.Points[0].Y / uor, 3)));
        }
    }
}
