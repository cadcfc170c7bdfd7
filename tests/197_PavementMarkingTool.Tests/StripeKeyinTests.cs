using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Serialization;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.DgnEC;
using Bentley.ECObjects.Instance;
using Bentley.Host;
using Bentley.MstnPlatformNET;
using Common.AECObjects;
using PavementMarkingTool;
using Xunit;

namespace PavementMarkingTool.Tests
{
    /// <summary>
    /// 197's add-in (PavementMarkingTool) loaded into ustation.exe: its start, the striping the Striping panel's Draw
    /// Stripes starts (the panel is WPF, so the stripes it resolves are set as it sets them) with the data points
    /// typed into the host's dispatch, and the stripe label key-in, on a design file with a centre line.
    /// </summary>
    public class StripeKeyinTests : IDisposable
    {
        private readonly string dir = Path.Combine(Path.GetTempPath(), "pavementmarking-" + Guid.NewGuid().ToString("N"));
        private static string AddIn => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PavementMarkingTool.dll");

        public StripeKeyinTests()
        {
            Directory.CreateDirectory(dir);
            File.WriteAllText(Path.Combine(dir, "payitemdb.xml"), "<PayitemDatabase><Category Title=\"Markings\"><PayItem><Attributes><Id>0711 11 160</Id>" +
                "<Description>Line,Solid,Yellow,Solid,6</Description><Layer>SOLID_6_YELLOW</Layer></Attributes></PayItem></Category></PayitemDatabase>");
            Ustation.Ustation.Reset();
            Ustation.Ustation.Run("define PELTELIN_STANDARDSDATA " + dir, "file new \"" + Path.Combine(dir, "road.dgn") + "\"", "level create SKIP_6_WHITE", "level create SOLID_6_YELLOW",
                "place line 0,0 100,0", "mdl load \"" + AddIn + "\"");
            // What the LoadMain key-in does before it builds its main form (the form hosts WPF, which Mono lacks; so
            // does the element-kind enum the element-picking methods keep, so the freeform methods are the ones run).
            typeof(Program).GetProperty("microstation").GetSetMethod(true).Invoke(null, new object[] { Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp });
            Program.InitSettings();
            File.WriteAllText(Path.Combine(dir, "AECMERGE.XML"), "<PayItemReference><PayItem><PayItemID><ID>0711 11 125</ID></PayItemID><PayItemDescription>SKIP</PayItemDescription><UnitOfMeasure units=\"GM\" /></PayItem></PayItemReference>");
            using (var reader = new StreamReader(Path.Combine(dir, "AECMERGE.XML")))
                Program.aecdb = (AECMergeDatabase)new XmlSerializer(typeof(AECMergeDatabase)).Deserialize(reader);
            // The pay-item item types the main panel creates when it opens.
            new PayItemItemTypes().Create();
            Program.InitializeStripes();
        }

        public void Dispose()
        {
            Program.InitializeStripes();
            StripeUtility.StripingMethod = Program.StripingMethodElementPoints;
            Ustation.Ustation.Reset();
            Directory.Delete(dir, true);
        }

        private static PavementMarking Marking(string id, string layer, string description)
        {
            return new PavementMarking(new Common.PayItem { attributes = new Common.Attributes { Id = id, Layer = layer, Description = description } });
        }

        private static double Uor => HostRuntime.ActiveModel.UorPerMaster;

        private static string Where(ElementData e)
        {
            return string.Join(" ", e.Points.Select(p => Math.Round(p.X / Uor, 3) + "," + Math.Round(p.Y / Uor, 3)));
        }

        private static ElementData[] Stripes(long before)
        {
            return HostRuntime.ActiveModel.Elements.Where(e => e.Id > before).ToArray();
        }

        [Fact]
        public void MdlLoad_CreatesTheLabelItemType()
        {
            using (var library = ItemTypeLibrary.FindByName(PayItemItemTypes.LibraryName, Session.Instance.GetActiveDgnFile()))
            {
                Assert.NotNull(library);
                Assert.NotNull(library.GetItemTypeByName("PMTLabel"));
            }
        }

        /// <summary>A freeform line is the first stripe itself (stripe 1's spacing is not added); the next lies its
        /// spacing beside it, mitred at the corners.</summary>
        [Fact]
        public void FreeformLine_TheLineIsTheFirstStripe()
        {
            long before = HostRuntime.ActiveModel.Elements.Max(e => e.Id);
            Program.Stripe00 = Marking("0711 11 125", "SKIP_6_WHITE", "Line,Skip,White,Dashed,6");
            Program.Stripe01 = Marking("0711 11 160", "SOLID_6_YELLOW", "Line,Solid,Yellow,Solid,6");
            StripeUtility.StripingMethod = Program.StripingMethodFreeformLine;
            StripeUtility.StripeSpacings[0] = 7;
            StripeUtility.StripeSpacings[1] = 3;

            StripeUtility.StartStripeCommand(null);
            Ustation.Ustation.Run("point absolute 0,20", "point absolute 50,20", "point absolute 50,60", "reset");

            ElementData[] stripes = Stripes(before);
            Assert.Equal(2, stripes.Length);
            Assert.Equal("0,20 50,20 50,60", Where(stripes[0]));
            Assert.Equal("0,17 53,17 53,60", Where(stripes[1]));
        }

        /// <summary>A freeform arc through three points is the first stripe; the next is the arc its spacing outside it,
        /// with stripe 1's pay item and the additional ones in stripe 1's item type.</summary>
        [Fact]
        public void FreeformArc_TheArcIsTheFirstStripe()
        {
            long before = HostRuntime.ActiveModel.Elements.Max(e => e.Id);
            Program.Stripe00 = Marking("0711 11 125", "SKIP_6_WHITE", "Line,Skip,White,Dashed,6");
            Program.Stripe01 = Marking("0711 11 160", "SOLID_6_YELLOW", "Line,Solid,Yellow,Solid,6");
            Program.StripingControlList0 = new List<PavementMarking> { Marking("0706 3", "SKIP_6_WHITE", "Marker,Raised,White,Reflective,4") };
            StripeUtility.StripingMethod = Program.StripingMethodFreeformArc;
            StripeUtility.StripeSpacings[1] = 5;

            StripeUtility.StartStripeCommand(null);
            string output = Ustation.Ustation.Run("point absolute 20,0", "point absolute 0,20", "point absolute -20,0");

            Assert.DoesNotContain("failed", output);
            ElementData[] stripes = Stripes(before);
            Assert.Equal(new[] { "Arc", "Arc" }, stripes.Select(s => s.Type));
            Assert.Equal(new[] { 20.0, 25.0 }, stripes.Select(s => Math.Round(s.Number("Radius1") / Uor, 6)));
            Assert.Equal(new[] { "SKIP_6_WHITE", "SOLID_6_YELLOW" }, stripes.Select(s => s.Level));
            long id = stripes[0].Id;
            var element = Session.Instance.GetActiveDgnModel().FindElementById(new ElementId(ref id));
            Assert.Equal("0711 11 125", PayItemItemTypes.GetPayItemNumber(element));
            IDgnECInstance item = new CustomItemHost(element, false).GetCustomItem(PayItemItemTypes.LibraryName, "PMTIT");
            Assert.Equal("0706 3", item.GetAsString("PayItems[0].PayItemNumber"));
        }

        /// <summary>The PlaceLabelStripe key-in: a stripe picked, the label (its pay item's width and colour) and its
        /// leader placed at the next data point, on the label level, in one graphic group.</summary>
        [Fact]
        public void PlaceLabelStripe_LabelsThePickedStripe()
        {
            Program.Stripe00 = Marking("0711 11 160", "SOLID_6_YELLOW", "Line,Solid,Yellow,Solid,6");
            StripeUtility.StripingMethod = Program.StripingMethodFreeformLine;
            StripeUtility.StartStripeCommand(null);
            Ustation.Ustation.Run("point absolute 0,20", "point absolute 50,20", "reset");
            long before = HostRuntime.ActiveModel.Elements.Max(e => e.Id);

            string output = Ustation.Ustation.Run("PavementMarkingTool PlaceLabelStripe", "point absolute 25,20", "point absolute 40,40");

            Assert.DoesNotContain("failed", output);
            ElementData[] label = Stripes(before);
            Assert.Contains(label, e => e.Values.Values.Any(v => v.Contains("6 YELLOW")));
            Assert.Single(label.Select(e => e.Values["graphicGroup"]).Distinct());
        }

        /// <summary>PlaceLabelStripe on a stripe whose pay item the database lacks: no label is built, so the data point
        /// places nothing.</summary>
        [Fact]
        public void PlaceLabelStripe_OnAStripeNotInTheDatabase_PlacesNothing()
        {
            Program.Stripe00 = Marking("0711 11 125", "SKIP_6_WHITE", "Line,Skip,White,Dashed,6");
            StripeUtility.StripingMethod = Program.StripingMethodFreeformLine;
            StripeUtility.StartStripeCommand(null);
            Ustation.Ustation.Run("point absolute 0,20", "point absolute 50,20", "reset");
            long before = HostRuntime.ActiveModel.Elements.Max(e => e.Id);

            string output = Ustation.Ustation.Run("PavementMarkingTool PlaceLabelStripe", "point absolute 25,20", "point absolute 40,40");

            Assert.Contains("ItemType not found", output);
            Assert.Empty(Stripes(before));
        }

        /// <summary>Without a stripe 1 pay item no command starts.</summary>
        [Fact]
        public void StartStripeCommand_WithoutAFirstStripe_StartsNothing()
        {
            long before = HostRuntime.ActiveModel.Elements.Max(e => e.Id);
            StripeUtility.StripingMethod = Program.StripingMethodFreeformLine;

            StripeUtility.StartStripeCommand(null);
            Ustation.Ustation.Run("point absolute 0,20", "point absolute 50,20", "reset");

            Assert.Empty(Stripes(before));
        }
    }
}
