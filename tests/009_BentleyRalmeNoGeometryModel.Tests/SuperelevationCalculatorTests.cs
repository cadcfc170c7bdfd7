/*
 * Tests superelevation standards read from an XML file that is written to a fresh temporary folder
 * for each test and deleted afterwards. The tests cover the option lists built from the file and a
 * write-and-reload round trip. They also cover rate interpolation by radius and transition length
 * by rate. Smaller pieces follow: exact-match tables, units set by name, runtime variables, the
 * tokenizer, the equation parser and curve adjustment options.
 */
using System;
using System.IO;
using Bentley.RalmeNo.GeometryModel.SuperElevation;
using Xunit;

namespace GeometryModel.Tests
{
    // A superelevation standards file: the options the superelevation settings offer from it, the file written back by
    // the calculator, and the rate and length tables the max e and transition length calculations read.
    public class SuperelevationCalculatorTests : IDisposable
    {
        /// <summary>
        /// One rate table with design speeds 50 and 60, and one transition table for speed 60 with
        /// one rotated lane; NC entries carry no numeric rate.
        /// </summary>
        private const string Standards =
@"<?xml version=""1.0"" encoding=""utf-8""?>
<OpenRoadsSuperelevation xmlns=""OpenRoads"">
  <Units length=""meter"" crossSlopeRoundingValue=""0.1"" stationRoundingValue=""1"" />
  <CreationByCorridorSettings eSelection=""AASHTO 6%"" lSelection=""Speed table"" designSpeed=""60"" pivotMethod=""Inside Edge"" />
  <MaximumERateCalculations>
    <RateTable name=""AASHTO 6%"">
      <DesignSpeedRateTable speed=""50"">
        <RateEntry radius=""1000"" eRate=""NC"" />
        <RateEntry radius=""100"" eRate=""0.06"" />
      </DesignSpeedRateTable>
      <DesignSpeedRateTable speed=""60"">
        <RateEntry radius=""1500"" eRate=""NC"" />
        <RateEntry radius=""1000"" eRate=""0.02"" />
        <RateEntry radius=""500"" eRate=""0.04"" />
      </DesignSpeedRateTable>
    </RateTable>
  </MaximumERateCalculations>
  <TransitionCalculations>
    <TransitionTable speed=""60"">
      <RotatedLanesTable nRotatedLanes=""1"">
        <TransitionEntry eRate=""0.02"" length=""30"" />
        <TransitionEntry eRate=""0.06"" length=""50"" />
      </RotatedLanesTable>
    </TransitionTable>
  </TransitionCalculations>
</OpenRoadsSuperelevation>";

        /// <summary>
        /// The Guid gives each test instance its own folder, so tests do not share files.
        /// </summary>
        private readonly string m_dir = Path.Combine(Path.GetTempPath(), "009se" + Guid.NewGuid().ToString("N"));
        private readonly string m_file;

        public SuperelevationCalculatorTests()
        {
            Directory.CreateDirectory(m_dir);
            m_file = Path.Combine(m_dir, "standards.xml");
            // Every test starts from the same standards file.
            File.WriteAllText(m_file, Standards);
        }

        public void Dispose()
        {
            // The recursive delete also removes copy.xml, which the round-trip test writes beside
            // the standards file.
            Directory.Delete(m_dir, true);
        }

        [Fact]
        public void SettingsOfferTheStandardsFilesTablesSpeedsAndDefaults()
        {
            var options = new SuperElevationOptions(m_file, true);

            Assert.True(options.IsValidFile);
            Assert.Equal(new[] { "AASHTO 6%" }, options.ESelectionList);
            Assert.Equal(new[] { "Speed table" }, options.LSelectionList);
            // The design speed list begins with an entry for taking the speed from civil geometry,
            // followed by the speeds found in the rate tables.
            Assert.Equal(new[] { "From civil geometry", "50", "60" }, options.DesignSpeedList);
            Assert.Equal("60", options.DefaultDesignSpeed);
            // The file's pivot method, Inside Edge, is entry 1 of the list.
            Assert.Equal(options.PivotMethodList[1], options.DefaultPivotMethod);
        }

        [Fact]
        public void FileWrittenBackLoadsToTheSameTables()
        {
            string copy = Path.Combine(m_dir, "copy.xml");
            // CreateXmlFile returns true once the copy is written.
            Assert.True(new SuperelevationCalculator(m_file).CreateXmlFile(copy));

            var reloaded = new SuperelevationCalculator(copy);
            Assert.True(reloaded.LoadedXML);
            Assert.Equal(new[] { "50", "60" }, reloaded.GetDesignSpeeds("AASHTO 6%"));
            // The pivot method comes back as its list index, 1, not as its name.
            Assert.Equal("1", reloaded.CreationByCorridorSettings.PivotMethod);
            // Radius 750 lies halfway between 1000 (0.02) and 500 (0.04), giving 0.03.
            Assert.Equal(0.03, reloaded.MaximumERateCalculations.RateTables[0].DesignSpeedRateTables[1].ComputeRate(750, true), 9);
            // Rate 0.04 lies halfway between 0.02 (length 30) and 0.06 (length 50), giving 40.
            Assert.Equal(40.0, reloaded.TransitionCalculations.TransitionTables[0].RotatedLanesTables[0].GetLength(0.04, true), 9);
            // With a rounding value of 0.1 applied to the percentage, 2.37% rounds to 2.4%, which
            // is 0.024.
            Assert.Equal(0.024, reloaded.Units.RoundCrossSlope(0.0237), 9);
        }

        [Fact]
        public void MissingFileLeavesTheCalculatorUnloaded()
        {
            var calculator = new SuperelevationCalculator(Path.Combine(m_dir, "none.xml"));

            Assert.False(calculator.LoadedXML);
            // With no file loaded, CreateXmlFile writes nothing and returns false.
            Assert.False(calculator.CreateXmlFile());
        }

        [Fact]
        public void RateIsInterpolatedBetweenRadiiButNeverFromNormalCrown()
        {
            DesignSpeedRateTable rates = new SuperelevationCalculator(m_file).MaximumERateCalculations.RateTables[0].DesignSpeedRateTables[1];

            // A radius of -750 gives the same 0.03 as 750, so the sign of the radius is ignored.
            Assert.Equal(0.03, rates.ComputeRate(-750, true), 9);
            // Without interpolation, 750 takes the rate of the next smaller radius, 500, which is
            // 0.04.
            Assert.Equal(0.04, rates.ComputeRate(750, false), 9);
            // 1200 lies between 1500 (NC) and 1000 (0.02); there is no rate to interpolate from at
            // NC, so the rate at 1000, 0.02, is used.
            Assert.Equal(0.02, rates.ComputeRate(1200, true), 9);
            // A radius beyond the 1500 NC entry gives -999.
            Assert.Equal(-999.0, rates.ComputeRate(2000, true), 9);
            // Below the smallest radius, the rate at 500, 0.04, is held.
            Assert.Equal(0.04, rates.ComputeRate(100, true), 9);
        }

        [Fact]
        public void LengthIsInterpolatedBetweenRatesAndHeldBeyondTheTable()
        {
            RotatedLanesTable lengths = new SuperelevationCalculator(m_file).TransitionCalculations.TransitionTables[0].RotatedLanesTables[0];

            // Without interpolation, 0.04 takes the length of the next higher rate, 0.06, which is
            // 50.
            Assert.Equal(50.0, lengths.GetLength(0.04, false), 9);
            // Rates outside 0.02 to 0.06 keep the end lengths: 30 below the table and 50 above it.
            Assert.Equal(30.0, lengths.GetLength(0.01, true), 9);
            Assert.Equal(50.0, lengths.GetLength(0.08, true), 9);
        }

        [Fact]
        public void ExactMatchTableFindsALaterEntry()
        {
            // An exactMatch table with three entries; the lookup must reach the middle entry, not
            // stop at the first.
            var table = new Table("speed", "exactMatch", "", new System.Collections.Generic.List<TableEntry> { new TableEntry("50", 1.0), new TableEntry("60", 2.0), new TableEntry("70", 3.0) });

            Assert.Equal(2.0, table.Value("60"), 9);
        }

        [Fact]
        public void UnitsSetByNameConvertLengths()
        {
            var calculator = new SuperelevationCalculator(m_file);
            // Units are set by name, and the other two arguments are left empty.
            calculator.SetUnits("foot", "", "");

            Assert.Equal(0.3048, calculator.Units.ConvertToMetric(1.0), 9);
        }

        [Fact]
        public void SavedRuntimeVariableKeepsItsDisplayName()
        {
            // The variable is written to an XML element and read back through the XmlElement
            // constructor.
            var variable = new RuntimeVariable("e", "Max rate", VariableType.DoubleVariable, "0.06", "", OverrideInternalOptionVariableType.None);

            Assert.Equal("Max rate", new RuntimeVariable(variable.CreateXmlElement(new System.Xml.XmlDocument())).DisplayName);
        }

        [Fact]
        public void TokenizerStepsPastAnUnknownCharacter()
        {
            // The first two calls take a and the unknown &, so the third call gives b.
            var tokenizer = new Tokenizer("a&b");
            tokenizer.NextToken(false);
            tokenizer.NextToken(false);

            Assert.Equal("b", tokenizer.NextToken(false).Value);
        }

        [Fact]
        public void AndBindsTighterThanOr()
        {
            // Read as (false and false) or true the result is True; grouping the other way would
            // give False.
            Assert.Equal("True", new EquationParser().Parse("false and false or true", null));
        }

        [Fact]
        public void MergedRateTableIsReadFromTheLargestRadiusDown()
        {
            var table = new DesignSpeedRateTable("60");
            table.AddRate(1000, "0.02");
            var other = new DesignSpeedRateTable("60");
            other.AddRate(1500, "NC");
            // After the merge the 1500 NC entry sits above 1000, so a radius of 2000 gives -999,
            // as it does with the full file.
            table.Merge(other);

            Assert.Equal(-999.0, table.ComputeRate(2000, true), 9);
        }

        [Fact]
        public void CurveToCurveOptionIsWrittenBackAsCurveToCurve()
        {
            var doc = new System.Xml.XmlDocument();
            doc.LoadXml("<CurveCurveAdjustmentOption adjustmentType=\"None\" />");

            // An element read as CurveCurveAdjustmentOption is written back under the same element
            // name.
            Assert.Equal("CurveCurveAdjustmentOption", new CurveAdjustmentOption(doc.DocumentElement).CreateXmlElement(doc).LocalName);
        }
    }
}
