/*
 * Checks the takeoff engine's rules on data built in memory. Each case fills a
 * QuantityTakeoffObjectData with pay items, xdata lists, offsets or stations, calls one static
 * loader or engine method, and compares the fields that call changes.
 * Engine.EventViewerMessageList is static state shared by every caller, so the quantity case
 * clears it before computing. The summary cases go through SummaryTableDataLoader, which reads a
 * whole QuantityTakeoffData rather than a single element.
 */
using System;
using System.Linq;
using Autodesk.AECC.Interop.Land;
using Autodesk.AutoCAD.DatabaseServices;
using GalviVio.Data_Classes;
using GalviVio.Data_Loaders;
using Engine = QuantityTakeoffManagerCore.QuantityTakeoffManager;
using SummaryTableDataLoader = QuantityTakeoffManager.SummaryTableDataLoader;
using Xunit;

namespace GalviVio.Tests
{
    /// <summary>The rules the takeoff rests on: entity-manager tags, formula overrides, quantities by compute method,
    /// and the summary rows' side.</summary>
    public class EngineRuleTests
    {
        /// <summary>
        /// Builds a pay item with unit LF and the given compute method. The quantity factor is kept
        /// as a string and defaults to "1", so a formula ending in *QF is multiplied by one unless
        /// it is overridden.
        /// </summary>
        private static PayItemData Item(string id, string computeMethod, string qf = "1") => new PayItemData
        {
            PayItemId = id,
            Description = "ITEM " + id,
            ComputeMethodData = new PayItemComputeMethodData { ComputeMethod = computeMethod, QuantityFactor = qf, UnitOfMeasure = "LF" }
        };

        [Fact]
        public void EntityManagerData_IsTakenOnlyFromTheEntityManagersOwnTags()
        {
            var tagged = new QuantityTakeoffObjectData();
            // Group code 1001 opens an application's block, and the 1000 strings after it are that
            // application's tags. The adhoc strings here carry their value in the last quoted
            // field, which is expected to land in Cycles ("3") and Duration ("10").
            tagged.EntityManagerXData.EntityManagerXDataList.AddRange(new[]
            {
                new TypedValue(1001, "ZalroRa"), new TypedValue(1000, "AlignmentName=CL"),
                new TypedValue(1000, "adhoc=\"CYCLES\",a,b,\"3\""), new TypedValue(1000, "adhoc=\"DURATION\",a,b,\"10\"")
            });
            EntityManagerDataLoader.LoadEntityManagerData(tagged);
            Assert.Equal(("CL", "3", "10"), (tagged.EntityManagerData.AlignmentName, tagged.EntityManagerData.Cycles, tagged.EntityManagerData.Duration));

            var other = new QuantityTakeoffObjectData();
            // The same AlignmentName tag under another application's block is ignored, so the data
            // keeps ApplicationName "AutoCAD" and an empty alignment.
            other.EntityManagerXData.EntityManagerXDataList.AddRange(new[] { new TypedValue(1001, "OtherApp"), new TypedValue(1000, "AlignmentName=CL") });
            EntityManagerDataLoader.LoadEntityManagerData(other);
            Assert.Equal(("AutoCAD", ""), (other.EntityManagerData.ApplicationName, other.EntityManagerData.AlignmentName));
        }

        [Fact]
        public void FormulaOverrides_ApplyOnlyToTheirPayItem_AndOnlyAsManyAsCounted()
        {
            var element = new QuantityTakeoffObjectData();
            element.PayItemDataList.Add(Item("A", "(A,LF,ELEMENT_LENGTH*QF)"));
            element.PayItemDataList.Add(Item("B", "(A,LF,ELEMENT_LENGTH*QF)"));
            // The list reads as a pay item id (1000), a count (1070) and then name/value pairs.
            // With the count at 1, only the QF pair belongs to B, so THICKNESS is not applied and
            // pay item A keeps its own factor.
            element.FormulaParameterXData.FormulaParametersList.AddRange(new[]
            {
                new TypedValue(1000, "B"), new TypedValue(1070, (short)1),
                new TypedValue(1000, "QF"), new TypedValue(1040, 2.5),
                new TypedValue(1000, "THICKNESS"), new TypedValue(1040, 4.0)
            });
            Engine.ApplyFormulaParameterOverrides(element);
            Assert.Equal("1", element.PayItemDataList[0].ComputeMethodData.QuantityFactor);
            Assert.Equal("2.5", element.PayItemDataList[1].ComputeMethodData.QuantityFactor);
            Assert.Equal("", element.PayItemDataList[1].ComputeMethodData.Thickness);
        }

        [Fact]
        public void Quantities_FollowTheFormula_AFixedQuantity_AndTheExtraLength()
        {
            // Cleared first so that Assert.Single below sees only the message from this
            // computation.
            Engine.EventViewerMessageList.Clear();
            var element = new QuantityTakeoffObjectData { Length = 120, Area = 50 };
            var byFormula = Item("A", "(A,LF,ELEMENT_LENGTH*QF)", "2");
            var fixedQuantity = Item("B", "(A,EA,ELEMENT_COUNT*QF)", "1.5");
            fixedQuantity.ComputeMethodData.QuantityValue = "10";
            var extra = Item("C", "(A,LF,ELEMENT_LENGTH*QF)");
            extra.ComputeMethodData.ExtraLength = "5";
            var none = Item("D", "");
            element.PayItemDataList.AddRange(new[] { byFormula, fixedQuantity, extra, none });

            Engine.ComputePayItemQuantities(element);

            // Traced: A is 120 * 2 = 240. B's fixed QuantityValue 10 replaces the count, so 10 *
            // 1.5 = 15. C adds ExtraLength to the length, so (120 + 5) * 1 = 125. D has no compute
            // method, so it gets 0 and produces one error message.
            Assert.Equal(new[] { 240.0, 15.0, 125.0, 0.0 }, element.PayItemDataList.Select(p => p.ComputedQuantity).ToArray());
            var message = Assert.Single(Engine.EventViewerMessageList);
            Assert.Equal(AeccEventMessageType.aeccEventMessageError, message.MessageType);
            Assert.Contains("\"D\" does Not have a valid Compute Method", message.Message);
        }

        [Fact]
        public void AFormulaWithABlankParameter_FailsWithAMessageNamingIt()
        {
            var element = new QuantityTakeoffObjectData { Length = 120 };
            element.PayItemDataList.Add(Item("A", "(A,SY,THICKNESS*ELEMENT_LENGTH*QF)"));
            // A blank parameter aborts the computation with a plain Exception. Its message names
            // the pay item and only the blank property; QF is "1", so it is not reported.
            var ex = Assert.Throws<Exception>(() => Engine.ComputePayItemQuantities(element));
            Assert.Contains("Pay Item Number: A", ex.Message);
            Assert.Contains("Thickness property is blank", ex.Message);
            Assert.DoesNotContain("Quantity Factor property is blank", ex.Message);
        }

        /// <summary>
        /// Traced: -5..-1 lies wholly left (LT), 0..4 starts at zero and runs right (RT), -2..3
        /// spans both sides (LT/RT), and 0..0 has no side ("???").
        /// </summary>
        [Theory]
        [InlineData(-5, -1, "LT")]
        [InlineData(0, 4, "RT")]
        [InlineData(-2, 3, "LT/RT")]
        [InlineData(0, 0, "???")]
        public void SummaryRows_TakeTheirSideFromTheOffsetRange(double min, double max, string side)
        {
            var data = new QuantityTakeoffData();
            var element = new QuantityTakeoffObjectData { MinOffset = min, MaxOffset = max };
            element.PayItemDataList.Add(Item("A", "(A,LF,ELEMENT_LENGTH*QF)"));
            data.QuantityTakeoffObjectsList.Add(element);
            var row = Assert.Single(SummaryTableDataLoader.GetSummaryTableData(data, false));
            Assert.Equal(side, row.Side);
        }

        [Fact]
        public void SummaryRows_AreOnePerPayItem_SortedByPayItemThenStation()
        {
            var data = new QuantityTakeoffData();
            // Two elements, one at station 300 with pay items B and A and one at station 100 with
            // A, give one row per pay item per element. The rows are ordered by pay item and then
            // by begin station.
            foreach (var (start, ids) in new[] { (300.0, new[] { "B", "A" }), (100.0, new[] { "A" }) })
            {
                var element = new QuantityTakeoffObjectData { StartStation = start, MinOffset = 1, MaxOffset = 2, Length = 12.34 };
                element.EntityManagerData.AlignmentName = "CL";
                foreach (var id in ids) element.PayItemDataList.Add(Item(id, "(A,LF,ELEMENT_LENGTH*QF)"));
                data.QuantityTakeoffObjectsList.Add(element);
            }
            var rows = SummaryTableDataLoader.GetSummaryTableData(data, false);
            Assert.Equal(new[] { "A@100", "A@300", "B@300" }, rows.Select(r => r.PayItemNumber + "@" + r.BeginStation).ToArray());
            // A length of 12.34 is shown with one decimal place, as "12.3".
            Assert.Equal("12.3", rows[0].Length);
        }
    }
}
