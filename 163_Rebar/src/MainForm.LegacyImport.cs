/*
 * Imports a fixed-column legacy rebar text file, picked through an open-file dialog, into the
 * form's unit list. Each non-empty row is sorted by its first character: a * row closes the open
 * unit, a U row starts a subunit, C adds a comment card, a V row and the row after it form one
 * varies card, Z files the open subunit, and any other row is a single-row fixed card. One forward
 * pass carries three pieces of state: the open unit u, the open subunit su and the latest card c.
 * Cards go into su, subunits into u, and units into allUnits. Rows whose bar type is outside 1 to
 * 43 become entries in unsupportedRows instead of cards, and those entries are shown in a separate
 * form after the unit tree is refreshed.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;

namespace Rebar
{
    public partial class MainForm
    {
        /// <summary>
        /// Does anything only when the user confirms the dialog and the chosen file exists;
        /// otherwise it returns without touching allUnits. Most conversions and Substring calls sit
        /// outside any try, so a malformed row throws out of the handler partway. Units already
        /// closed by a * row stay in allUnits, but the tree refresh and the unsupported-rows form
        /// are never reached.
        /// </summary>
        private void legacyRebarFilesToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // The filter offers only *.INP files. The file's extension is not checked again after
            // the user picks a file.
            OpenFileDialog get_path = new OpenFileDialog();
            get_path.Filter = "Legacy Rebar File | *.INP";

            if (get_path.ShowDialog() == DialogResult.OK)
            {
                // If the file has gone by the time the dialog closes, the handler ends without a
                // message.
                if (File.Exists(get_path.FileName))
                {
                    // The whole file is read at once. Each element is one row without its line
                    // break, so every column position below is a 0-based index into that row.
                    var textlines = File.ReadAllLines(get_path.FileName);
                    // Counter behind the unit names. The first unit is named from its starting
                    // value of 1, and each * row raises it before building the next name.
                    int unit_name = 1;

                    // The open unit. It is added to allUnits at each * row and once more after the
                    // loop, so any file, even an empty one, adds at least one unit.
                    Unit u = new Unit
                    {
                        Name = "Unit " + unit_name,
                        SubUnits = new List<SubUnit>()
                    };

                    // The starting subunit has no Name, so a U row does not file it. Cards that
                    // appear before any U row land here and reach a unit only if a Z row arrives
                    // first.
                    SubUnit su = new SubUnit
                    {
                        Cards = new List<Card>()
                    };

                    // Placeholder only. Every card branch assigns a fresh Card to c before adding
                    // it, so this instance is never added.
                    Card c = new Card();

                    // i is also advanced inside the V branch to consume that card's second row.
                    // The loop's own increment then steps past it, so each varies card uses two
                    // rows.
                    for (int i = 0; i < textlines.Length; i++)
                    {
                        // Empty lines hold no row and are skipped.
                        if (textlines[i].Length == 0) continue;
                        // U, C, V and Z are compared after ToUpper, so lower-case letters work
                        // too, while * must match exactly. Any other first character, such as a
                        // space or a digit, makes the row a fixed card.
                        string firstChar = textlines[i].Substring(0, 1);

                        // A "*" row closes the current unit and starts a new one, numbered one
                        // past the last (Unit 1, Unit 2, and so on).
                        if (firstChar == "*")
                        {
                            // Only the unit is filed here. su is left open, so it is added to
                            // whichever unit is open when the next U or Z row arrives.
                            allUnits.Add(u);
                            // The new unit starts with an empty subunit list. Its name is set on
                            // the next statement, once the counter has been raised.
                            u = new Unit
                            {
                                SubUnits = new List<SubUnit>()
                            };
                            u.Name = "Unit " + ++unit_name;
                        }
                        else if (firstChar.ToUpper() == "U")
                        {
                            // A Name shows that su came from an earlier U row. The nameless
                            // starting subunit is therefore dropped here rather than added.
                            if (su.Name != null)
                            {
                                u.SubUnits.Add(su);
                            }

                            // NumRequired is the five characters starting at index 2, trimmed and
                            // converted. The name is everything from index 6 onward, trimmed. A
                            // row shorter than 7 characters, or a count that is not an integer,
                            // throws uncaught. ParentUnit copies u's name as it is at this moment.
                            su = new SubUnit
                            {
                                Name = textlines[i].Substring(6).Trim(),
                                ParentUnit = u.Name,
                                NumRequired = Convert.ToInt32(textlines[i].Substring(2, 5).Trim()),
                                Cards = new List<Card>()
                            };
                        }
                        else if (firstChar.ToUpper() == "C")
                        {
                            // A comment card has every leg flag set to blank and the text
                            // "Comment" as its bar type, and it skips the range check. The
                            // designation is the row minus its first character, so "CSEE NOTE"
                            // gives "SEE NOTE", and a lone "C" gives an empty string.
                            c = new Card
                            {
                                isBlankB = true,
                                isBlankBMax = true,
                                isBlankBMin = true,

                                isBlankC = true,
                                isBlankCMax = true,
                                isBlankCMin = true,

                                isBlankD = true,
                                isBlankDMax = true,
                                isBlankDMin = true,

                                isBlankE = true,
                                isBlankEMax = true,
                                isBlankEMin = true,

                                isBlankF = true,
                                isBlankFMax = true,
                                isBlankFMin = true,

                                isBlankH = true,
                                isBlankHMax = true,
                                isBlankHMin = true,

                                isBlankJ = true,
                                isBlankJMax = true,
                                isBlankJMin = true,

                                isBlankK = true,

                                isBlankN = true,

                                isBlankO = true,
                                isBlankOMax = true,
                                isBlankOMin = true,

                                BarType = "Comment",
                                Designation = textlines[i].Substring(1, textlines[i].Length - 1)
                            };

                            // Comment cards also get a TotalLength from CalculateBarLength, stored
                            // as text, before they join the open subunit.
                            c.TotalLength = CalculateBarLength(c).ToString();
                            su.Cards.Add(c);
                        }
                        else if (firstChar.ToUpper() == "V")
                        {
                            // A varies card starts with every flag blank, and the switch below
                            // clears a flag for each field it reads. BarSize comes from indexes 1
                            // to 2. The designation is the nine characters at indexes 3 to 11,
                            // kept untrimmed. A row shorter than 12 characters throws here,
                            // outside any try.
                            c = new Card
                            {
                                isBlankB = true,
                                isBlankBMax = true,
                                isBlankBMin = true,

                                isBlankC = true,
                                isBlankCMax = true,
                                isBlankCMin = true,

                                isBlankD = true,
                                isBlankDMax = true,
                                isBlankDMin = true,

                                isBlankE = true,
                                isBlankEMax = true,
                                isBlankEMin = true,

                                isBlankF = true,
                                isBlankFMax = true,
                                isBlankFMin = true,

                                isBlankH = true,
                                isBlankHMax = true,
                                isBlankHMin = true,

                                isBlankJ = true,
                                isBlankJMax = true,
                                isBlankJMin = true,

                                isBlankK = true,

                                isBlankN = true,

                                isBlankO = true,
                                isBlankOMax = true,
                                isBlankOMin = true,

                                NumberOfSets = 1,

                                BarSize = Convert.ToInt32(textlines[i].Substring(1, 2)),
                                Designation = textlines[i].Substring(3, 9)
                            };

                            // Length of the first row. The max-row reads below replace it with the
                            // second row's length, so each field test measures the row that field
                            // comes from.
                            int varies_len = textlines[i].Length;

                            // NumberOfBars is read from indexes 12 to 16. A failure shows the
                            // exception text followed directly by the row, then parsing goes on
                            // with NumberOfBars left as it was.
                            try
                            {
                                c.NumberOfBars = Convert.ToInt32(textlines[i].Substring(12, 5).Trim());
                            }
                            catch (Exception e1)
                            {
                                MessageBox.Show(e1.Message + textlines[i]);
                            }

                            // Two characters at indexes 17 to 18, trimmed, so " 5" becomes "5".
                            // BarType stays text because both switches below match it as text.
                            c.BarType = textlines[i].Substring(17, 2).Trim();

                            // The style digit sits at index 19. A space leaves AStyle untouched,
                            // and any other non-digit throws, since this read is outside the try.
                            if (textlines[i].Substring(19, 1) != " ")
                            {
                                c.AStyle = Convert.ToInt32(textlines[i].Substring(19, 1));
                            }

                            // The same one-character rule applies to GStyle at index 20. The row
                            // must be at least 21 characters long to reach this point.
                            if (textlines[i].Substring(20, 1) != " ")
                            {
                                c.GStyle = Convert.ToInt32(textlines[i].Substring(20, 1));
                            }

                            // A bar type that is not an integer, including a blank, makes
                            // Convert.ToInt32 throw here, outside every try. Types outside 1 to 43
                            // are listed for the user, no card is added, and i moves past the
                            // paired max row so it is not read as a row of its own.
                            if (Convert.ToInt32(c.BarType) < 1 || Convert.ToInt32(c.BarType) > 43)
                            {
                                // The record keeps the unit name, the subunit name (null if no U
                                // row has come yet), the whole row text and the bar type text.
                                UnsupportedBarType ubt = new UnsupportedBarType
                                {
                                    Unit = u.Name,
                                    Subunit = su.Name,
                                    Card = textlines[i],
                                    BarType = c.BarType
                                };
                                unsupportedRows.Add(ubt);
                                // Skipping the paired max row here keeps it from being parsed as a
                                // row of its own on the next pass.
                                i++;
                            }
                            else
                            {
                                // Only the field reads are guarded. After a failure the card still
                                // gets its empty-string fills, flags and TotalLength, and it is
                                // added to su with whatever fields were read before the error.
                                try
                                {
                                    // Bar type 8 is read like 5, as the flag switch below also
                                    // treats it.
                                    switch (c.BarType)
                                    {
                                        // Types that use one leg read B from both rows, with no
                                        // length tests, so each row must be at least 27 characters
                                        // long.
                                        case "1":
                                        case "3":
                                        case "17":
                                        case "18":
                                        case "33":
                                        case "34":
                                            // Field B occupies indexes 21 to 26. Each
                                            // six-character leg is trimmed and passed through
                                            // ConvertLengthTo3Decimals before it is stored.
                                            c.BLength = ConvertLengthTo3Decimals(textlines[i].Substring(21, 6).Trim());
                                            c.isBlankB = false;
                                            // i now points at the max row. It is read with the
                                            // same column layout as the first row.
                                            i++;
                                            c.BMax = ConvertLengthTo3Decimals(textlines[i].Substring(21, 6).Trim());
                                            c.isBlankBMax = false;
                                            break;

                                        // Type 2 reads B and C, plus N as three characters at
                                        // index 69. Its max row supplies B and C.
                                        case "2":
                                            c.BLength = ConvertLengthTo3Decimals(textlines[i].Substring(21, 6).Trim());
                                            c.isBlankB = false;
                                            // The length tests use column + 5 (32 for C at 27). So
                                            // a row that ends exactly at the last character of a
                                            // field, such as 33 characters for C, still reads it,
                                            // while a row of exactly 32 characters skips it. The
                                            // fixed-bar path uses the same tests.
                                            if (varies_len > 32) { c.CLength = ConvertLengthTo3Decimals(textlines[i].Substring(27, 6).Trim()); c.isBlankC = false; }
                                            // N is stored as trimmed text without
                                            // ConvertLengthTo3Decimals, unlike the six-character
                                            // legs. O follows the same rule further down.
                                            if (varies_len > 69) { c.NLength = textlines[i].Substring(69, 3).Trim(); c.isBlankN = false; }

                                            i++;
                                            // A max row that is shorter than the first row still
                                            // yields BMax, as long as it reaches 27 characters,
                                            // and then skips the fields it is too short for.
                                            varies_len = textlines[i].Length;
                                            c.BMax = ConvertLengthTo3Decimals(textlines[i].Substring(21, 6).Trim());
                                            c.isBlankBMax = false;
                                            if (varies_len > 32) { c.CMax = ConvertLengthTo3Decimals(textlines[i].Substring(27, 6).Trim()); c.isBlankCMax = false; }
                                            break;

                                        // These four types read legs B and C from both rows.
                                        case "4":
                                        case "10":
                                        case "14":
                                        case "24":
                                            c.BLength = ConvertLengthTo3Decimals(textlines[i].Substring(21, 6).Trim());
                                            c.isBlankB = false;
                                            if (varies_len > 32) { c.CLength = ConvertLengthTo3Decimals(textlines[i].Substring(27, 6).Trim()); c.isBlankC = false; }

                                            i++;
                                            varies_len = textlines[i].Length;
                                            c.BMax = ConvertLengthTo3Decimals(textlines[i].Substring(21, 6).Trim());
                                            c.isBlankBMax = false;
                                            if (varies_len > 32) { c.CMax = ConvertLengthTo3Decimals(textlines[i].Substring(27, 6).Trim()); c.isBlankCMax = false; }
                                            break;

                                        // Unlike the nested tests on the fixed path, these are
                                        // separate ifs. Each later field needs a longer row, so a
                                        // row long enough for E has already given C and D. In
                                        // every case the max row supplies at most B, C and D, so E
                                        // and the legs after it never get a max value from this
                                        // import.
                                        case "5":
                                        case "6":
                                        case "7":
                                        case "8":
                                        case "26":
                                        case "28":
                                        case "29":
                                        case "35":
                                        case "37":
                                        case "42":
                                            c.BLength = ConvertLengthTo3Decimals(textlines[i].Substring(21, 6).Trim());
                                            c.isBlankB = false;
                                            if (varies_len > 32) { c.CLength = ConvertLengthTo3Decimals(textlines[i].Substring(27, 6).Trim()); c.isBlankC = false; }
                                            if (varies_len > 38) { c.DLength = ConvertLengthTo3Decimals(textlines[i].Substring(33, 6).Trim()); c.isBlankD = false; }
                                            if (varies_len > 44) { c.ELength = ConvertLengthTo3Decimals(textlines[i].Substring(39, 6).Trim()); c.isBlankE = false; }

                                            i++;
                                            varies_len = textlines[i].Length;
                                            c.BMax = ConvertLengthTo3Decimals(textlines[i].Substring(21, 6).Trim());
                                            c.isBlankBMax = false;
                                            if (varies_len > 32) { c.CMax = ConvertLengthTo3Decimals(textlines[i].Substring(27, 6).Trim()); c.isBlankCMax = false; }
                                            if (varies_len > 38) { c.DMax = ConvertLengthTo3Decimals(textlines[i].Substring(33, 6).Trim()); c.isBlankDMax = false; }
                                            break;

                                        // Legs B to F are read from the first row, and legs B to D
                                        // from the max row.
                                        case "9":
                                        case "22":
                                        case "30":
                                            c.BLength = ConvertLengthTo3Decimals(textlines[i].Substring(21, 6).Trim());
                                            c.isBlankB = false;
                                            if (varies_len > 32) { c.CLength = ConvertLengthTo3Decimals(textlines[i].Substring(27, 6).Trim()); c.isBlankC = false; }
                                            if (varies_len > 38) { c.DLength = ConvertLengthTo3Decimals(textlines[i].Substring(33, 6).Trim()); c.isBlankD = false; }
                                            if (varies_len > 44) { c.ELength = ConvertLengthTo3Decimals(textlines[i].Substring(39, 6).Trim()); c.isBlankE = false; }
                                            if (varies_len > 50) { c.FLength = ConvertLengthTo3Decimals(textlines[i].Substring(45, 6).Trim()); c.isBlankF = false; }

                                            i++;
                                            varies_len = textlines[i].Length;
                                            c.BMax = ConvertLengthTo3Decimals(textlines[i].Substring(21, 6).Trim());
                                            c.isBlankBMax = false;
                                            if (varies_len > 32) { c.CMax = ConvertLengthTo3Decimals(textlines[i].Substring(27, 6).Trim()); c.isBlankCMax = false; }
                                            if (varies_len > 38) { c.DMax = ConvertLengthTo3Decimals(textlines[i].Substring(33, 6).Trim()); c.isBlankDMax = false; }
                                            break;

                                        // These six types read legs B, C and D from both rows.
                                        case "11":
                                        case "13":
                                        case "15":
                                        case "23":
                                        case "32":
                                        case "38":
                                            c.BLength = ConvertLengthTo3Decimals(textlines[i].Substring(21, 6).Trim());
                                            c.isBlankB = false;
                                            if (varies_len > 32) { c.CLength = ConvertLengthTo3Decimals(textlines[i].Substring(27, 6).Trim()); c.isBlankC = false; }
                                            if (varies_len > 38) { c.DLength = ConvertLengthTo3Decimals(textlines[i].Substring(33, 6).Trim()); c.isBlankD = false; }

                                            i++;
                                            varies_len = textlines[i].Length;
                                            c.BMax = ConvertLengthTo3Decimals(textlines[i].Substring(21, 6).Trim());
                                            c.isBlankBMax = false;
                                            if (varies_len > 32) { c.CMax = ConvertLengthTo3Decimals(textlines[i].Substring(27, 6).Trim()); c.isBlankCMax = false; }
                                            if (varies_len > 38) { c.DMax = ConvertLengthTo3Decimals(textlines[i].Substring(33, 6).Trim()); c.isBlankDMax = false; }
                                            break;

                                        // Type 12 adds O, the three characters at index 72, which
                                        // need a row of at least 75 characters. Example: a
                                        // 74-character row gives B and C but leaves O unread.
                                        case "12":
                                            c.BLength = ConvertLengthTo3Decimals(textlines[i].Substring(21, 6).Trim());
                                            c.isBlankB = false;
                                            if (varies_len > 32) { c.CLength = ConvertLengthTo3Decimals(textlines[i].Substring(27, 6).Trim()); c.isBlankC = false; }
                                            if (varies_len > 74) { c.OLength = textlines[i].Substring(72, 3).Trim(); c.isBlankO = false; }

                                            i++;
                                            varies_len = textlines[i].Length;
                                            c.BMax = ConvertLengthTo3Decimals(textlines[i].Substring(21, 6).Trim());
                                            c.isBlankBMax = false;
                                            if (varies_len > 32) { c.CMax = ConvertLengthTo3Decimals(textlines[i].Substring(27, 6).Trim()); c.isBlankCMax = false; }
                                            break;

                                        // Legs B to F are read, plus N once the row reaches 72
                                        // characters.
                                        case "16":
                                        case "40":
                                            c.BLength = ConvertLengthTo3Decimals(textlines[i].Substring(21, 6).Trim());
                                            c.isBlankB = false;
                                            if (varies_len > 32) { c.CLength = ConvertLengthTo3Decimals(textlines[i].Substring(27, 6).Trim()); c.isBlankC = false; }
                                            if (varies_len > 38) { c.DLength = ConvertLengthTo3Decimals(textlines[i].Substring(33, 6).Trim()); c.isBlankD = false; }
                                            if (varies_len > 44) { c.ELength = ConvertLengthTo3Decimals(textlines[i].Substring(39, 6).Trim()); c.isBlankE = false; }
                                            if (varies_len > 50) { c.FLength = ConvertLengthTo3Decimals(textlines[i].Substring(45, 6).Trim()); c.isBlankF = false; }
                                            if (varies_len > 71) { c.NLength = textlines[i].Substring(69, 3).Trim(); c.isBlankN = false; }

                                            i++;
                                            varies_len = textlines[i].Length;
                                            c.BMax = ConvertLengthTo3Decimals(textlines[i].Substring(21, 6).Trim());
                                            c.isBlankBMax = false;
                                            if (varies_len > 32) { c.CMax = ConvertLengthTo3Decimals(textlines[i].Substring(27, 6).Trim()); c.isBlankCMax = false; }
                                            if (varies_len > 38) { c.DMax = ConvertLengthTo3Decimals(textlines[i].Substring(33, 6).Trim()); c.isBlankDMax = false; }
                                            break;

                                        // Legs B through J are read, seven in all, with H at index
                                        // 51 and J at index 57.
                                        case "19":
                                        case "27":
                                            c.BLength = ConvertLengthTo3Decimals(textlines[i].Substring(21, 6).Trim());
                                            c.isBlankB = false;
                                            if (varies_len > 32) { c.CLength = ConvertLengthTo3Decimals(textlines[i].Substring(27, 6).Trim()); c.isBlankC = false; }
                                            if (varies_len > 38) { c.DLength = ConvertLengthTo3Decimals(textlines[i].Substring(33, 6).Trim()); c.isBlankD = false; }
                                            if (varies_len > 44) { c.ELength = ConvertLengthTo3Decimals(textlines[i].Substring(39, 6).Trim()); c.isBlankE = false; }
                                            if (varies_len > 50) { c.FLength = ConvertLengthTo3Decimals(textlines[i].Substring(45, 6).Trim()); c.isBlankF = false; }
                                            if (varies_len > 56) { c.HLength = ConvertLengthTo3Decimals(textlines[i].Substring(51, 6).Trim()); c.isBlankH = false; }
                                            if (varies_len > 62) { c.JLength = ConvertLengthTo3Decimals(textlines[i].Substring(57, 6).Trim()); c.isBlankJ = false; }

                                            i++;
                                            varies_len = textlines[i].Length;
                                            c.BMax = ConvertLengthTo3Decimals(textlines[i].Substring(21, 6).Trim());
                                            c.isBlankBMax = false;
                                            if (varies_len > 32) { c.CMax = ConvertLengthTo3Decimals(textlines[i].Substring(27, 6).Trim()); c.isBlankCMax = false; }
                                            if (varies_len > 38) { c.DMax = ConvertLengthTo3Decimals(textlines[i].Substring(33, 6).Trim()); c.isBlankDMax = false; }
                                            break;

                                        // Legs B through H are read from the first row.
                                        case "20":
                                        case "25":
                                        case "31":
                                        case "43":
                                            c.BLength = ConvertLengthTo3Decimals(textlines[i].Substring(21, 6).Trim());
                                            c.isBlankB = false;
                                            if (varies_len > 32) { c.CLength = ConvertLengthTo3Decimals(textlines[i].Substring(27, 6).Trim()); c.isBlankC = false; }
                                            if (varies_len > 38) { c.DLength = ConvertLengthTo3Decimals(textlines[i].Substring(33, 6).Trim()); c.isBlankD = false; }
                                            if (varies_len > 44) { c.ELength = ConvertLengthTo3Decimals(textlines[i].Substring(39, 6).Trim()); c.isBlankE = false; }
                                            if (varies_len > 50) { c.FLength = ConvertLengthTo3Decimals(textlines[i].Substring(45, 6).Trim()); c.isBlankF = false; }
                                            if (varies_len > 56) { c.HLength = ConvertLengthTo3Decimals(textlines[i].Substring(51, 6).Trim()); c.isBlankH = false; }

                                            i++;
                                            varies_len = textlines[i].Length;
                                            c.BMax = ConvertLengthTo3Decimals(textlines[i].Substring(21, 6).Trim());
                                            c.isBlankBMax = false;
                                            if (varies_len > 32) { c.CMax = ConvertLengthTo3Decimals(textlines[i].Substring(27, 6).Trim()); c.isBlankCMax = false; }
                                            if (varies_len > 38) { c.DMax = ConvertLengthTo3Decimals(textlines[i].Substring(33, 6).Trim()); c.isBlankDMax = false; }
                                            break;

                                        // Type 21 reads eight legs, B through K, the most of any
                                        // type. K occupies indexes 63 to 68 and needs a row of 69
                                        // characters.
                                        case "21":
                                            c.BLength = ConvertLengthTo3Decimals(textlines[i].Substring(21, 6).Trim());
                                            c.isBlankB = false;
                                            if (varies_len > 32) { c.CLength = ConvertLengthTo3Decimals(textlines[i].Substring(27, 6).Trim()); c.isBlankC = false; }
                                            if (varies_len > 38) { c.DLength = ConvertLengthTo3Decimals(textlines[i].Substring(33, 6).Trim()); c.isBlankD = false; }
                                            if (varies_len > 44) { c.ELength = ConvertLengthTo3Decimals(textlines[i].Substring(39, 6).Trim()); c.isBlankE = false; }
                                            if (varies_len > 50) { c.FLength = ConvertLengthTo3Decimals(textlines[i].Substring(45, 6).Trim()); c.isBlankF = false; }
                                            if (varies_len > 56) { c.HLength = ConvertLengthTo3Decimals(textlines[i].Substring(51, 6).Trim()); c.isBlankH = false; }
                                            if (varies_len > 62) { c.JLength = ConvertLengthTo3Decimals(textlines[i].Substring(57, 6).Trim()); c.isBlankJ = false; }
                                            if (varies_len > 68) { c.KLength = ConvertLengthTo3Decimals(textlines[i].Substring(63, 6).Trim()); c.isBlankK = false; }

                                            i++;
                                            varies_len = textlines[i].Length;
                                            c.BMax = ConvertLengthTo3Decimals(textlines[i].Substring(21, 6).Trim());
                                            c.isBlankBMax = false;
                                            if (varies_len > 32) { c.CMax = ConvertLengthTo3Decimals(textlines[i].Substring(27, 6).Trim()); c.isBlankCMax = false; }
                                            if (varies_len > 38) { c.DMax = ConvertLengthTo3Decimals(textlines[i].Substring(33, 6).Trim()); c.isBlankDMax = false; }
                                            break;

                                        // Type 36 reads legs B to E plus the three-character O
                                        // field.
                                        case "36":
                                            c.BLength = ConvertLengthTo3Decimals(textlines[i].Substring(21, 6).Trim());
                                            c.isBlankB = false;
                                            if (varies_len > 32) { c.CLength = ConvertLengthTo3Decimals(textlines[i].Substring(27, 6).Trim()); c.isBlankC = false; }
                                            if (varies_len > 38) { c.DLength = ConvertLengthTo3Decimals(textlines[i].Substring(33, 6).Trim()); c.isBlankD = false; }
                                            if (varies_len > 44) { c.ELength = ConvertLengthTo3Decimals(textlines[i].Substring(39, 6).Trim()); c.isBlankE = false; }
                                            if (varies_len > 74) { c.OLength = textlines[i].Substring(72, 3).Trim(); c.isBlankO = false; }

                                            i++;
                                            varies_len = textlines[i].Length;
                                            c.BMax = ConvertLengthTo3Decimals(textlines[i].Substring(21, 6).Trim());
                                            c.isBlankBMax = false;
                                            if (varies_len > 32) { c.CMax = ConvertLengthTo3Decimals(textlines[i].Substring(27, 6).Trim()); c.isBlankCMax = false; }
                                            if (varies_len > 38) { c.DMax = ConvertLengthTo3Decimals(textlines[i].Substring(33, 6).Trim()); c.isBlankDMax = false; }
                                            break;

                                        // Type 39 reads legs B to D plus the three-character N
                                        // field.
                                        case "39":
                                            c.BLength = ConvertLengthTo3Decimals(textlines[i].Substring(21, 6).Trim());
                                            c.isBlankB = false;
                                            if (varies_len > 32) { c.CLength = ConvertLengthTo3Decimals(textlines[i].Substring(27, 6).Trim()); c.isBlankC = false; }
                                            if (varies_len > 38) { c.DLength = ConvertLengthTo3Decimals(textlines[i].Substring(33, 6).Trim()); c.isBlankD = false; }
                                            if (varies_len > 71) { c.NLength = textlines[i].Substring(69, 3).Trim(); c.isBlankN = false; }

                                            i++;
                                            varies_len = textlines[i].Length;
                                            c.BMax = ConvertLengthTo3Decimals(textlines[i].Substring(21, 6).Trim());
                                            c.isBlankBMax = false;
                                            if (varies_len > 32) { c.CMax = ConvertLengthTo3Decimals(textlines[i].Substring(27, 6).Trim()); c.isBlankCMax = false; }
                                            if (varies_len > 38) { c.DMax = ConvertLengthTo3Decimals(textlines[i].Substring(33, 6).Trim()); c.isBlankDMax = false; }
                                            break;

                                        // Type 41 reads B to H and K but skips J. Because the K
                                        // test stands alone, a 69-character row fills K even
                                        // though the J field is never read.
                                        case "41":
                                            c.BLength = ConvertLengthTo3Decimals(textlines[i].Substring(21, 6).Trim());
                                            c.isBlankB = false;
                                            if (varies_len > 32) { c.CLength = ConvertLengthTo3Decimals(textlines[i].Substring(27, 6).Trim()); c.isBlankC = false; }
                                            if (varies_len > 38) { c.DLength = ConvertLengthTo3Decimals(textlines[i].Substring(33, 6).Trim()); c.isBlankD = false; }
                                            if (varies_len > 44) { c.ELength = ConvertLengthTo3Decimals(textlines[i].Substring(39, 6).Trim()); c.isBlankE = false; }
                                            if (varies_len > 50) { c.FLength = ConvertLengthTo3Decimals(textlines[i].Substring(45, 6).Trim()); c.isBlankF = false; }
                                            if (varies_len > 56) { c.HLength = ConvertLengthTo3Decimals(textlines[i].Substring(51, 6).Trim()); c.isBlankH = false; }
                                            if (varies_len > 68) { c.KLength = ConvertLengthTo3Decimals(textlines[i].Substring(63, 6).Trim()); c.isBlankK = false; }

                                            i++;
                                            varies_len = textlines[i].Length;
                                            c.BMax = ConvertLengthTo3Decimals(textlines[i].Substring(21, 6).Trim());
                                            c.isBlankBMax = false;
                                            if (varies_len > 32) { c.CMax = ConvertLengthTo3Decimals(textlines[i].Substring(27, 6).Trim()); c.isBlankCMax = false; }
                                            if (varies_len > 38) { c.DMax = ConvertLengthTo3Decimals(textlines[i].Substring(33, 6).Trim()); c.isBlankDMax = false; }
                                            break;
                                    }
                                }
                                catch (Exception)
                                {
                                    // The row shown is the one just before i. After i++ that is
                                    // the V row. For example, a V row that is the last line of the
                                    // file fails on the missing max row, and the V row itself is
                                    // shown.
                                    MessageBox.Show("There was an error found with this varies data: " + textlines[i - 1]);
                                }

                                // Every leg that was not read becomes an empty string, so all ten
                                // length fields hold text before CalculateBarLength runs.
                                if (c.BLength == null) c.BLength = "";
                                if (c.CLength == null) c.CLength = "";
                                if (c.DLength == null) c.DLength = "";
                                if (c.ELength == null) c.ELength = "";
                                if (c.FLength == null) c.FLength = "";
                                if (c.HLength == null) c.HLength = "";
                                if (c.JLength == null) c.JLength = "";
                                if (c.KLength == null) c.KLength = "";
                                if (c.NLength == null) c.NLength = "";
                                if (c.OLength == null) c.OLength = "";

                                // Marks as non-blank the legs the bar type uses, whether or not a
                                // value was read. Example: a type 9 first row of 40 characters
                                // stores E and F as "", yet isBlankE and isBlankF end false. The
                                // Max flags are left as the reading switch set them.
                                switch (c.BarType)
                                {
                                    case "1": case "3": case "17": case "18": case "33": case "34":
                                        c.isBlankB = false;
                                        break;

                                    case "2":
                                        c.isBlankB = false;
                                        c.isBlankC = false;
                                        c.isBlankN = false;
                                        break;

                                    case "4": case "10": case "14": case "24":
                                        c.isBlankB = false;
                                        c.isBlankC = false;
                                        break;

                                    case "5": case "6": case "7": case "8": case "26": case "28": case "29": case "35": case "37": case "42":
                                        c.isBlankB = false;
                                        c.isBlankC = false;
                                        c.isBlankD = false;
                                        c.isBlankE = false;
                                        break;

                                    case "9": case "22": case "30":
                                        c.isBlankB = false;
                                        c.isBlankC = false;
                                        c.isBlankD = false;
                                        c.isBlankE = false;
                                        c.isBlankF = false;
                                        break;

                                    case "11": case "13": case "15": case "23": case "32": case "38":
                                        c.isBlankB = false;
                                        c.isBlankC = false;
                                        c.isBlankD = false;
                                        break;

                                    case "12":
                                        c.isBlankB = false;
                                        c.isBlankC = false;
                                        c.isBlankO = false;
                                        break;

                                    case "16": case "40":
                                        c.isBlankB = false;
                                        c.isBlankC = false;
                                        c.isBlankD = false;
                                        c.isBlankE = false;
                                        c.isBlankF = false;
                                        c.isBlankN = false;
                                        break;

                                    case "19": case "27":
                                        c.isBlankB = false;
                                        c.isBlankC = false;
                                        c.isBlankD = false;
                                        c.isBlankE = false;
                                        c.isBlankF = false;
                                        c.isBlankH = false;
                                        c.isBlankJ = false;
                                        break;

                                    case "20": case "25": case "31": case "43":
                                        c.isBlankB = false;
                                        c.isBlankC = false;
                                        c.isBlankD = false;
                                        c.isBlankE = false;
                                        c.isBlankF = false;
                                        c.isBlankH = false;
                                        break;

                                    case "21":
                                        c.isBlankB = false;
                                        c.isBlankC = false;
                                        c.isBlankD = false;
                                        c.isBlankE = false;
                                        c.isBlankF = false;
                                        c.isBlankH = false;
                                        c.isBlankJ = false;
                                        c.isBlankK = false;
                                        break;

                                    case "36":
                                        c.isBlankB = false;
                                        c.isBlankC = false;
                                        c.isBlankD = false;
                                        c.isBlankE = false;
                                        c.isBlankO = false;
                                        break;

                                    case "39":
                                        c.isBlankB = false;
                                        c.isBlankC = false;
                                        c.isBlankD = false;
                                        c.isBlankN = false;
                                        break;

                                    case "41":
                                        c.isBlankB = false;
                                        c.isBlankC = false;
                                        c.isBlankD = false;
                                        c.isBlankE = false;
                                        c.isBlankF = false;
                                        c.isBlankH = false;
                                        c.isBlankK = false;
                                        break;

                                    default:
                                        // Reached only by text that converts to 1 to 43 but
                                        // matches none of the spellings above, such as "05". The
                                        // first switch then reads nothing, and this exception is
                                        // not caught in this method.
                                        throw new Exception();
                                }

                                // Computed last, once every length field is a string and the flags
                                // are final.
                                c.TotalLength = CalculateBarLength(c).ToString();
                                // Two rows produce one card in the open subunit.
                                su.Cards.Add(c);
                            }
                        }
                        else if (firstChar.ToUpper() == "Z" || (i == textlines.Length))
                        {
                            // A Z row files the open subunit into u without replacing su, so cards
                            // that follow still join that same subunit.
                            u.SubUnits.Add(su);
                        }
                        else
                        {
                            // A fixed card uses the same column layout as the first row of a
                            // varies card. NumberOfBars is converted without Trim; Convert.ToInt32
                            // accepts surrounding spaces but throws on other text. NumberOfSets is
                            // not set here, unlike on a varies card, and none of these reads is
                            // guarded.
                            c = new Card
                            {
                                BarSize = Convert.ToInt32(textlines[i].Substring(1, 2)),
                                Designation = textlines[i].Substring(3, 9),

                                NumberOfBars = Convert.ToInt32(textlines[i].Substring(12, 5)),

                                BarType = textlines[i].Substring(17, 2).Trim()
                            };

                            // A fixed card is only one row, so an unsupported type is recorded
                            // without moving i. No card is built into su for this row.
                            if (Convert.ToInt32(c.BarType) < 1 || Convert.ToInt32(c.BarType) > 43)
                            {
                                UnsupportedBarType ubt = new UnsupportedBarType
                                {
                                    Unit = u.Name,
                                    Subunit = su.Name,
                                    Card = textlines[i],
                                    BarType = c.BarType
                                };
                                unsupportedRows.Add(ubt);
                            }
                            else
                            {
                                // The style columns at indexes 19 and 20 are read as on the varies
                                // path: a space skips the field, and a non-digit throws.
                                if (textlines[i].Substring(19, 1) != " ")
                                {
                                    c.AStyle = Convert.ToInt32(textlines[i].Substring(19, 1));
                                }

                                if (textlines[i].Substring(20, 1) != " ")
                                {
                                    c.GStyle = Convert.ToInt32(textlines[i].Substring(20, 1));
                                }

                                // B is read with no length test, so a fixed row shorter than 27
                                // characters throws from Substring, uncaught.
                                c.BLength = ConvertLengthTo3Decimals(textlines[i].Substring(21, 6).Trim());

                                // The nested tests below run against this length.
                                int len = textlines[i].Length;

                                // Each leg is read only if the row reaches that field's last
                                // character, and each test is nested in the previous one. So legs
                                // fill from B rightward with no gaps. A field cut short by the end
                                // of the row is not read, nor is any field after it.
                                if (len > 32)
                                {
                                    c.CLength = ConvertLengthTo3Decimals(textlines[i].Substring(27, 6).Trim());
                                    if (len > 38)
                                    {
                                        c.DLength = ConvertLengthTo3Decimals(textlines[i].Substring(33, 6).Trim());
                                        if (len > 44)
                                        {
                                            c.ELength = ConvertLengthTo3Decimals(textlines[i].Substring(39, 6).Trim());
                                            if (len > 50)
                                            {
                                                c.FLength = ConvertLengthTo3Decimals(textlines[i].Substring(45, 6).Trim());
                                                if (len > 56)
                                                {
                                                    c.HLength = ConvertLengthTo3Decimals(textlines[i].Substring(51, 6).Trim());
                                                    if (len > 62)
                                                    {
                                                        c.JLength = ConvertLengthTo3Decimals(textlines[i].Substring(57, 6).Trim());
                                                        if (len > 68)
                                                        {
                                                            c.KLength = ConvertLengthTo3Decimals(textlines[i].Substring(63, 6).Trim());
                                                            // N needs 72 characters and O needs 75. Example: a
                                                            // row of exactly 72 characters fills B through K and
                                                            // N but leaves O unread.
                                                            if (len > 71)
                                                            {
                                                                // N and O are kept as trimmed text without
                                                                // ConvertLengthTo3Decimals, as on the varies path.
                                                                c.NLength = textlines[i].Substring(69, 3).Trim();
                                                                if (len > 74)
                                                                {
                                                                    c.OLength = textlines[i].Substring(72, 3).Trim();
                                                                }
                                                            }
                                                        }
                                                    }
                                                }
                                            }
                                        }
                                    }
                                }

                                // The flags are set only after the reads, and the reads never
                                // touch them. The switch below therefore decides the main leg
                                // flags, while every Max and Min flag stays blank on fixed cards.
                                c.isBlankB = true;
                                c.isBlankBMax = true;
                                c.isBlankBMin = true;

                                c.isBlankC = true;
                                c.isBlankCMax = true;
                                c.isBlankCMin = true;

                                c.isBlankD = true;
                                c.isBlankDMax = true;
                                c.isBlankDMin = true;

                                c.isBlankE = true;
                                c.isBlankEMax = true;
                                c.isBlankEMin = true;

                                c.isBlankF = true;
                                c.isBlankFMax = true;
                                c.isBlankFMin = true;

                                c.isBlankH = true;
                                c.isBlankHMax = true;
                                c.isBlankHMin = true;

                                c.isBlankJ = true;
                                c.isBlankJMax = true;
                                c.isBlankJMin = true;

                                c.isBlankK = true;

                                c.isBlankN = true;

                                c.isBlankO = true;
                                c.isBlankOMax = true;
                                c.isBlankOMin = true;

                                // Legs the row was too short to reach become "" here.
                                if (c.BLength == null) c.BLength = "";
                                if (c.CLength == null) c.CLength = "";
                                if (c.DLength == null) c.DLength = "";
                                if (c.ELength == null) c.ELength = "";
                                if (c.FLength == null) c.FLength = "";
                                if (c.HLength == null) c.HLength = "";
                                if (c.JLength == null) c.JLength = "";
                                if (c.KLength == null) c.KLength = "";
                                if (c.NLength == null) c.NLength = "";
                                if (c.OLength == null) c.OLength = "";

                                // Uses the same leg set for each type as the varies switch, spread
                                // over more cases. The flags follow the type, not the row length.
                                // Example: a type 1 row of 45 characters keeps text in C, D and E,
                                // yet only B is marked non-blank.
                                switch (c.BarType)
                                {
                                    case "1": case "3": case "34":
                                        c.isBlankB = false;
                                        break;

                                    case "2":
                                        c.isBlankB = false;
                                        c.isBlankC = false;
                                        c.isBlankN = false;
                                        break;

                                    case "4":
                                        c.isBlankB = false;
                                        c.isBlankC = false;
                                        break;

                                    case "5": case "6": case "7": case "26": case "28": case "29": case "35": case "37": case "42":
                                        c.isBlankB = false;
                                        c.isBlankC = false;
                                        c.isBlankD = false;
                                        c.isBlankE = false;
                                        break;

                                    case "8":
                                        c.isBlankB = false;
                                        c.isBlankC = false;
                                        c.isBlankD = false;
                                        c.isBlankE = false;
                                        break;

                                    case "9": case "22": case "30":
                                        c.isBlankB = false;
                                        c.isBlankC = false;
                                        c.isBlankD = false;
                                        c.isBlankE = false;
                                        c.isBlankF = false;
                                        break;

                                    case "10": case "14": case "24":
                                        c.isBlankB = false;
                                        c.isBlankC = false;
                                        break;

                                    case "11": case "13": case "15": case "23": case "32": case "38":
                                        c.isBlankB = false;
                                        c.isBlankC = false;
                                        c.isBlankD = false;
                                        break;

                                    case "12":
                                        c.isBlankB = false;
                                        c.isBlankC = false;
                                        c.isBlankO = false;
                                        break;

                                    case "16": case "40":
                                        c.isBlankB = false;
                                        c.isBlankC = false;
                                        c.isBlankD = false;
                                        c.isBlankE = false;
                                        c.isBlankF = false;
                                        c.isBlankN = false;
                                        break;

                                    case "17": case "33":
                                        c.isBlankB = false;
                                        break;

                                    case "18":
                                        c.isBlankB = false;
                                        break;

                                    case "19": case "27":
                                        c.isBlankB = false;
                                        c.isBlankC = false;
                                        c.isBlankD = false;
                                        c.isBlankE = false;
                                        c.isBlankF = false;
                                        c.isBlankH = false;
                                        c.isBlankJ = false;
                                        break;

                                    case "20": case "25": case "31": case "43":
                                        c.isBlankB = false;
                                        c.isBlankC = false;
                                        c.isBlankD = false;
                                        c.isBlankE = false;
                                        c.isBlankF = false;
                                        c.isBlankH = false;
                                        break;

                                    case "21":
                                        c.isBlankB = false;
                                        c.isBlankC = false;
                                        c.isBlankD = false;
                                        c.isBlankE = false;
                                        c.isBlankF = false;
                                        c.isBlankH = false;
                                        c.isBlankJ = false;
                                        c.isBlankK = false;
                                        break;

                                    case "36":
                                        c.isBlankB = false;
                                        c.isBlankC = false;
                                        c.isBlankD = false;
                                        c.isBlankE = false;
                                        c.isBlankO = false;
                                        break;

                                    case "39":
                                        c.isBlankB = false;
                                        c.isBlankC = false;
                                        c.isBlankD = false;
                                        c.isBlankN = false;
                                        break;

                                    case "41":
                                        c.isBlankB = false;
                                        c.isBlankC = false;
                                        c.isBlankD = false;
                                        c.isBlankE = false;
                                        c.isBlankF = false;
                                        c.isBlankH = false;
                                        c.isBlankK = false;
                                        break;

                                    default:
                                        // As on the varies path, only text such as "05", which
                                        // converts into range but matches no case, gets here, and
                                        // the exception leaves the handler.
                                        throw new Exception();
                                }

                                // TotalLength is computed from the finished card and stored as
                                // text.
                                c.TotalLength = CalculateBarLength(c).ToString();

                                // Every SubUnit built in this method already has a Cards list when
                                // it is created.
                                if (su.Cards == null) su.Cards = new List<Card>();
                                su.Cards.Add(c);
                            }
                        }
                    }

                    // Files the last open unit, even one with no subunits. The subunit still open
                    // at this point is not added; only U and Z rows move a subunit into its unit.
                    allUnits.Add(u);

                    // Both calls run only after every row has been parsed without an escaping
                    // exception.
                    RefreshUnitTreeView();
                    ClearPictureBoxes();

                    // This method only adds to unsupportedRows and never clears it. The form
                    // appears whenever the list holds any entries.
                    if (unsupportedRows.Count > 0)
                    {
                        UnsupportedBarTypeForm unsup = new UnsupportedBarTypeForm(unsupportedRows);
                        // Show opens the form without blocking, so the handler returns while the
                        // list is still on screen.
                        unsup.Show();
                    }
                }
            }
        }
    }
}
