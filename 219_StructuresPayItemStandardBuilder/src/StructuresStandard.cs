/*
 * Reads the pay-item-to-standard mapping from the first worksheet of an Excel workbook through
 * ClosedXML. Each row from row 2 up to the first empty row can yield one standard, and its
 * companion standards come from column triplets starting at column 6. The method also appends
 * distinct "number: description" strings to a list supplied by the caller. The returned standards
 * are matched to pay items by standardPayItem.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace StructuresPayItemStandardBuilder
{
    public class StructuresStandard
    {
        public string standardPayItem;
        public string standardNumber;
        public string legacyStandardNumber;
        public string standardDescription;
        public bool required;

        /// <summary>
        /// Filled only by readStandardsFile; its entries have an empty pay item.
        /// </summary>
        public List<StructuresStandard> goesWithStandards;

        public StructuresStandard(string inPayItem, string inStandardNumber, string inLegacyStandardNumber, string inStandardDescription)
        {
            this.standardPayItem = inPayItem;
            this.standardNumber = inStandardNumber;
            this.legacyStandardNumber = inLegacyStandardNumber;
            this.standardDescription = inStandardDescription;
            goesWithStandards = new List<StructuresStandard>();
        }

        public static List<StructuresStandard> readStandardsFile(string filename,
            List<string> structuresNumberDescriptionList)
        {
            List<StructuresStandard> standardsList = new List<StructuresStandard>();

            ClosedXML.Excel.XLWorkbook wb = new ClosedXML.Excel.XLWorkbook(filename);

            var ws1 = wb.Worksheet(1);

            // Row 1 is treated as a header, and reading stops at the first empty row, so rows
            // after a blank one are never read.
            int row_num = 2;
            var current_row = ws1.Row(row_num);
            while (!current_row.IsEmpty())
            {
                string payItemNumber = (string)current_row.Cell(1).Value;
                string standardNumber = (string)current_row.Cell(3).Value;
                string legacyStandardNumber = (string)current_row.Cell(4).Value;
                string standardDescription = (string)current_row.Cell(5).Value;

                // Entries containing "delete" in any letter case are left out, and Contains keeps
                // the list free of duplicates, in first-seen order.
                string numDesc = standardNumber + ": " + standardDescription;
                if (!structuresNumberDescriptionList.Contains(numDesc)
                    && !numDesc.ToLower().Contains("delete"))
                {
                    structuresNumberDescriptionList.Add(numDesc);
                }

                // Rows missing a pay item or standard number, or marked "delete", produce no
                // standard, and their companion columns are ignored.
                if ((payItemNumber != "") && (standardNumber != "")
                    && !numDesc.ToLower().Contains("delete"))
                {
                    StructuresStandard standard = new StructuresStandard(payItemNumber,
                        standardNumber, legacyStandardNumber, standardDescription);

                    // Triplets are read at columns 6–8, then 9–11, and so on. The loop ends at the
                    // first triplet whose first or second cell is empty or whose first cell
                    // contains "delete".
                    int std_col = 6;
                    bool done = false;
                    while (!done)
                    {
                        string temp = (string)current_row.Cell(std_col).Value;
                        if (((string)current_row.Cell(std_col).Value != "")
                            && ((string)current_row.Cell(std_col + 1).Value != "")
                            && !temp.ToLower().Contains("delete"))
                        {
                            string stdpayItemNumber = (string)current_row.Cell(std_col).Value;
                            string stdstandardNumber = (string)current_row.Cell(std_col + 1).Value;
                            string stdstandardDescription = (string)current_row.Cell(std_col + 2).Value;

                            numDesc = stdpayItemNumber + ": " + stdstandardDescription;
                            if (!structuresNumberDescriptionList.Contains(numDesc)
                                && !numDesc.ToLower().Contains("delete"))
                            {
                                structuresNumberDescriptionList.Add(numDesc);
                            }

                            // The triplet's cells fill standardNumber, legacyStandardNumber and
                            // standardDescription in that order. Companions stay inside
                            // goesWithStandards and are not added to the returned list.
                            StructuresStandard standard1 = new StructuresStandard("", stdpayItemNumber,
                                stdstandardNumber, stdstandardDescription);
                            standard.goesWithStandards.Add(standard1);
                        }
                        else
                        {
                            done = true;
                        }
                        std_col += 3;
                    }
                    // One standard is added per qualifying row; rows that repeat a pay item or
                    // standard each add their own entry.
                    standardsList.Add(standard);
                }
                row_num++;
                current_row = ws1.Row(row_num);
            }
            return standardsList;
        }
    }
}
