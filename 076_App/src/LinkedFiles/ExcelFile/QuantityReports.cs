/*
 * Builds Excel quantity reports from an Access database of pay items and quantities, driven by an
 * XML settings file that names worksheets, rows and columns. Each report entry point copies a
 * template workbook to the output path and opens the copy through ExcelDocument. It then loads pay
 * items with their quantities over OLE DB, writes rows, subtotals and totals, and saves and closes
 * the copy. The shared-column and unique-column reports fetch one pay item at a time by name,
 * prune its quantities with adhoc filters and sort them by adhoc value and station; the
 * sheet-totals report instead loads whole tables into a Context and groups quantities by boundary.
 * Station text comes from SetStation, which shifts absolute stations through the equality regions
 * of a chain, and number formats come from unit precisions in Application.Settings.Peltelin.
 */
using System.Linq;
using System.Collections.Generic;
using System.Data.OleDb;
using BELTALOR.Helpers;
using System.Xml;
using System.Windows.Forms;
using Microsoft.Office.Interop.Excel;

namespace App.LinkedFiles.ExcelFile {
    /// <summary>
    /// All members are static; the only state kept between calls is PayItem's ID counter, and each
    /// report opens and closes its own workbook and database connections.
    /// </summary>
    internal static class QuantityReports {
        //=========================================================================================
        // Manual Entry Sheet Totals Report 
        //

        internal static void RunReportSheetTotals(string templateExcelPath, string outputExcelPath, string xmlPath, string accessPath, bool uppercase) {
            // Writes one row per pay item, with per-boundary subtotals in tabulation columns
            // spread over as many sheets as the boundaries need, a page subtotal on each sheet and
            // a grand total on the last sheet only. Layout comes from the XML settings and all
            // data comes from Context.
            XmlDocument xmlSettings = new XmlDocument();
            xmlSettings.Load(xmlPath);

            // GetColumn yields -1 when the settings have no Column node for that source, so each
            // of these columns has to be configured for the report to write to it.
            int payItemCol = GetColumn("PayItem", xmlSettings);
            int descriptionCol = GetColumn("Description", xmlSettings);
            int unitCol = GetColumn("Unit", xmlSettings);
            int subtotalCol = GetColumn("SubTotal", xmlSettings);
            int grandtotalCol = GetColumn("GrandTotal", xmlSettings);
            // TabulationColumns gives how many boundaries fit on one sheet, the first tabulation
            // column, and the row that receives the boundary labels.
            int tabCount = (int)XmlHelper.GetAttributeValueAsDouble(xmlSettings, "//TabulationColumns", "count");
            int tabStart = ExcelDocument.GetColNum(XmlHelper.GetAttributeValue(xmlSettings, "//TabulationColumns", "start"));
            int tabHeaderRow = (int)XmlHelper.GetAttributeValueAsDouble(xmlSettings, "//TabulationColumns", "headerRow");
            int startRow = (int)XmlHelper.GetAttributeValueAsDouble(xmlSettings, "//Worksheets", "startRow");
            string worksheetBaseName = XmlHelper.GetAttributeValue(xmlSettings, "//Worksheets", "baseName");
            // Each boundary occupies two columns, so with a start column of 5 the boundaries on a
            // page land in columns 5, 7 and 9.
            int tabColumnSpacing = 2;

            Context context = new Context();
            context.Uppercase = uppercase;
            // Uppercase must be set before Populate, because every string read from the database
            // passes through that flag.
            context.Populate(accessPath);

            // Boundaries are ordered by their number so pages show them in sequence; Take removes
            // what it returns, so this list is consumed as pages are built.
            List<Boundary> orderedBoundaries = context.Boundaries.Select(a => a.Value).OrderBy(b => b.Number).ToList();
            List<PayItem> payItems = context.PayItems.Select(a => a.Value).OrderBy(b => b.Name).ToList();
            int cycles = orderedBoundaries.Count;
            // The template is copied first and only the copy is opened, so the template file is
            // never written.
            Application.FileCopy(templateExcelPath, outputExcelPath, true);

            ExcelDocument excel = new ExcelDocument();
            excel.Load(outputExcelPath);

            List<SheetTotalPage> sheets = new List<SheetTotalPage>();

            int sheetNo = 1;
            // The do-while always creates at least one page, even with no boundaries. Sheet 1 is
            // the template's own sheet; later sheets are copies of it named with the base name and
            // the sheet number.
            do {
                if(sheetNo > 1)
                    excel.CopyWorksheet(1, sheetNo, worksheetBaseName + sheetNo);

                SheetTotalPage page = new SheetTotalPage();
                page.Index = sheetNo;
                // Take always reads from index 0 because it removes the items it returns, so each
                // page receives the next tabCount boundaries and the last page may hold fewer.
                page.Boundaries = Take(orderedBoundaries, 0, tabCount);
                sheets.Add(page);

                if(sheetNo > 1)
                    cycles -= tabCount;
                sheetNo += 1;
            } while(cycles > tabCount);

            // r is the output row: it starts at the configured start row, advances by one per pay
            // item, and is the same row on every page.
            int r = startRow;
            foreach  (PayItem payItem in payItems) {
                // Boundary and page subtotals use one decimal place more than the unit precision;
                // the grand total further on uses the unit precision itself.
                string numberFormat = getNumberFormat(payItem.Unit, 1);

                // Gathers the pay item's quantities from every page so the grand total is rounded
                // once from the full sum rather than added up from rounded page values.
                List<Quantity> trackedQuantities = new List<Quantity>();

                foreach (SheetTotalPage page in sheets) {
                    excel.SetCellValue(payItem.Name, r, payItemCol, page.Index);
                    excel.SetCellValue(payItem.Description, r, descriptionCol, page.Index);
                    excel.SetCellValue(payItem.Unit, r, unitCol, page.Index);

                    int i = tabStart;

                    List<Quantity> trackedQuantitiesInPage = new List<Quantity>();
                    foreach (Boundary boundary in page.Boundaries) {
                        // Reference equality works here because Context links each quantity to the
                        // same Boundary instance that it stores in its dictionary.
                        List<Quantity> quantities = payItem.Quantities.Where(a => a.Boundary == boundary).ToList();

                        trackedQuantities.AddRange(quantities);
                        trackedQuantitiesInPage.AddRange(quantities);

                        // For an empty list finish is -1, so the sum is 0; with the
                        // greater-than-zero check the cell is then left blank.
                        double subtotal = GetQuantitySubTotal(0, (quantities.Count - 1), quantities, numberFormat);
                        if(subtotal > 0) { 
                            excel.SetCellValue(subtotal, numberFormat, r, i, page.Index);
                        }

                        // The header row gets the boundary name prefixed with S-; a boundary named
                        // 12 shows as S-12.
                        excel.SetCellValue("S-" + boundary.Name, tabHeaderRow, i, page.Index);

                        i += tabColumnSpacing;
                    }

                    // Add page subtotal.
                    double pageSubtotal = GetQuantitySubTotal(0, (trackedQuantitiesInPage.Count - 1), trackedQuantitiesInPage, numberFormat);
                    if(pageSubtotal > 0) {
                        excel.SetCellValue(pageSubtotal, numberFormat, r, subtotalCol, page.Index);
                    }
                }

                numberFormat = getNumberFormat(payItem.Unit, 0);
                double total = GetQuantitySubTotal(0, (trackedQuantities.Count - 1), trackedQuantities, numberFormat);
                if(total > 0) {
                    // The grand total is written only on the last page, and only when it is above
                    // zero.
                    excel.SetCellValue(total, numberFormat, r, grandtotalCol, sheets[sheets.Count - 1].Index);
                }

                r += 1;
            }

            excel.Save();
            excel.Exit();
        }

        /// <summary>
        /// Moves up to count items, starting at index, out of takeFrom into a new list, so takeFrom
        /// shrinks. With a 7-item list, count 3 and index 0, successive calls return items 1 to 3,
        /// then 4 to 6, then item 7, and after that empty lists.
        /// </summary>
        internal static List<T> Take<T>(List<T> takeFrom, int index, int count) {
            List<T> rtn = new List<T>();

            // The loop also stops when the source runs out, so count may exceed what remains.
            for(int i = 0; (i < count) && index < takeFrom.Count; i++) {
                rtn.Add(takeFrom[index]);
                takeFrom.RemoveAt(index);
            }

            return rtn;
        }

        //=========================================================================================
        // Unique Column Report and Shared Column Report
        //

        internal static void RunReportSharedColumn(string templateExcelPath, string outputExcelPath, string xmlPath, string accessPath, bool uppercase) {
            // Shared-column report: every pay item listed in the settings is written as a block of
            // rows on one repeating worksheet layout, with its name, description, unit and total
            // on the first row and one row per quantity. Quantities overflow onto copies of the
            // worksheet when a sheet's row range is full.
            XmlDocument xmlSettings = new XmlDocument();
            xmlSettings.Load(xmlPath);

            // Each PayItem node supplies a name and an optional adhoc filter; both lists keep the
            // settings order.
            XmlNodeList xmlPayItems = xmlSettings.SelectNodes("//PayItem");

            List<string> payItemNames = new List<string>();
            List<KeyValuePair<string, string>> adhocFilter = new List<KeyValuePair<string, string>>();

            foreach(XmlNode xml in xmlPayItems) {
                string name = XmlHelper.GetAttributeValue(xml, "name");
                payItemNames.Add(name);
                string adhoc = XmlHelper.GetAttributeValue(xml, "adhoc");
                adhocFilter.Add(new KeyValuePair<string, string>(name, adhoc));
            }

            // Names not found in the database produce no PayItem, so the result can be shorter
            // than payItemNames.
            List<PayItem> payItems = GetPayItems(accessPath, xmlSettings, payItemNames.ToArray(), uppercase);
            // Filtering runs before sorting and before the sheet count, so removed quantities take
            // no rows and pay items left with none disappear.
            FilterByAdhocs(payItems, adhocFilter);
            payItems = SortPayitems(payItems, xmlSettings);

            // Populate nodes for primary excel sheets
            XmlNode tableNode = xmlSettings.SelectSingleNode("//Worksheet1");
            string worksheetName = XmlHelper.GetAttributeValue(tableNode, "name");
            // startRow and endRow are inclusive; int.Parse throws if either attribute is absent or
            // not a number.
            int worksheetStartRow = int.Parse(XmlHelper.GetAttributeValue(tableNode, "startRow"));
            int worksheetEndRow = int.Parse(XmlHelper.GetAttributeValue(tableNode, "endRow"));

            tableNode = xmlSettings.SelectSingleNode("//WorksheetNaming");
            string worksheetBaseName = XmlHelper.GetAttributeValue(tableNode, "name");
            int worksheetStartSuffix = int.Parse(XmlHelper.GetAttributeValue(tableNode, "startSuffix"));

            int payItemCol = GetColumn("PayItem", xmlSettings);
            int descriptionCol = GetColumn("Description", xmlSettings);
            int stationMinCol = GetColumn("StationMin", xmlSettings);
            int stationToCol = GetColumn("StationTo", xmlSettings);
            int stationMaxCol = GetColumn("StationMax", xmlSettings);
            int sideCol = GetColumn("Side", xmlSettings);
            int elementIDCol = GetColumn("ElementID", xmlSettings);
            int unitCol = GetColumn("Unit", xmlSettings);
            int quantityCol = GetColumn("Quantity", xmlSettings);
            int quantityGrossCol = GetColumn("QuantityGross", xmlSettings);
            int quantityDeductionCol = GetColumn("QuantityDeduction", xmlSettings);
            int quantityTotalCol = GetColumn("QuantityTotal", xmlSettings);

            // Create base copy for working in.
            Application.FileCopy(templateExcelPath, outputExcelPath, true);
            ExcelDocument excel = new ExcelDocument();
            excel.Load(outputExcelPath);

            // Rows per sheet, counting both ends: rows 10 to 34 give 25.
            int totalRows = (worksheetEndRow - worksheetStartRow + 1);

            // Ensure the worksheet exists
            int worksheetIndex = excel.GetWorksheetIndex(worksheetName);
            // A negative index means the sheet was not found; the report then stops before saving,
            // leaving the copied template at the output path.
            if(worksheetIndex < 0) {
                MessageBox.Show("Worksheet " + worksheetName + " not found! Aborting");
                return;
            }

            // Calculate the needed sheets
            int quantities = 0;
            // Counts every quantity row to know how many copies are needed; a pay item's header
            // shares the row of its first quantity, so headers add nothing. With 25 rows per sheet
            // and 60 quantities the loop copies twice (60, then 35, then 10 left), giving three
            // sheets.
            foreach(PayItem pay in payItems)
                quantities += pay.Quantities.Count;
            int worksheetIndexIter = worksheetIndex;
            int copyCount = 1;
            while(quantities > totalRows) {
                quantities -= totalRows;
                // Each copy goes right after the previous one and is named with the base name and
                // a rising suffix, so the sheet indexes used for writing run consecutively from
                // worksheetIndex.
                excel.CopyWorksheet(worksheetIndexIter, worksheetIndexIter + 1, worksheetBaseName + worksheetStartSuffix);
                worksheetStartSuffix += 1;
                worksheetIndexIter += 1;
                copyCount += 1;
            }

            // iter is the current row and curWorksheetIndex the current sheet; they carry over
            // between pay items, so a new pay item continues where the previous one ended instead
            // of starting a new sheet.
            int iter = worksheetStartRow;
            int curWorksheetIndex = worksheetIndex;
            UnitFilter filter = new UnitFilter();
            foreach(PayItem pay in payItems) {
                // Calculate number format from precision settings
                string numberFormat = getNumberFormat(pay.Unit, 1);

                // The formatted Quantity Value coming out of access may not be in 
                // the same format as the rest of the denoted units
                for (int i = 0; i < pay.Quantities.Count; ++i)
                {
                    Quantity quantity = pay.Quantities[i];

                    // Each stored quantity is rounded in place to one decimal beyond the unit
                    // precision, so the total and the written cells work from the same rounded
                    // values; with a unit precision of 1, a value of 3.456 becomes 3.46.
                    double formattedQuantity = GetQuantityValue(quantity, numberFormat);
                    quantity.QuantityValue = formattedQuantity.ToString();
                }
                // The pay item total uses the unit precision: values of 1.24 and 1.24 sum to 2.48,
                // which rounds to 2.5 under format 0.0.
                numberFormat = getNumberFormat(pay.Unit, 0);
                double overallSubtotal = GetQuantitySubTotal(0, pay.Quantities.Count - 1, pay.Quantities, numberFormat);

                // Write pay item headers
                excel.SetCellValue(pay.Name, iter, payItemCol, curWorksheetIndex);
                // The header shares the row of the pay item's first quantity, since iter does not
                // advance until a quantity has been written.
                excel.SetCellValue(pay.Description, iter, descriptionCol, curWorksheetIndex);
                excel.SetCellValue(pay.Unit, iter, unitCol, curWorksheetIndex);
                excel.SetCellValue(overallSubtotal, numberFormat, iter, quantityTotalCol, curWorksheetIndex);

                // Re-Calculate number format from precision settings
                numberFormat = getNumberFormat(pay.Unit, 1);

                // Write quantity data
                for(int j = 0; j < pay.Quantities.Count; j++) {
                    Quantity quantity = pay.Quantities[j];
                    // Element IDs are blanked for units outside the configured list; see
                    // UnitFilter.
                    quantity.ElementID = filter.FilterElementID(pay.Unit, quantity.ElementID);

                    // When a pay item's quantities spill onto a new sheet, its first row there
                    // repeats the name and unit and marks the description as continued; j != 0
                    // excludes the first quantity, whose header is already written.
                    if(j != 0 && iter == worksheetStartRow) {
                        // First row, on subsequent tables, repeat header.
                        excel.SetCellValue(pay.Name, iter, payItemCol, curWorksheetIndex);
                        excel.SetCellValue(pay.Description + " (CONT'D)", iter, descriptionCol, curWorksheetIndex);
                        excel.SetCellValue(pay.Unit, iter, unitCol, curWorksheetIndex);
                    }

                    // Remove bottom border if not end of the list for this pay item
                    if(j + 1 != pay.Quantities.Count && iter != worksheetEndRow) {
                        // Remove the bottom border
                        excel.SetCellBorder(iter, quantityTotalCol, XlBordersIndex.xlEdgeBottom, XlLineStyle.xlLineStyleNone, curWorksheetIndex);
                        // Both the total column and the column after it lose their bottom edge on
                        // every row except the pay item's last quantity and the sheet's end row,
                        // so one pay item reads as a single block.
                        excel.SetCellBorder(iter, quantityTotalCol + 1, XlBordersIndex.xlEdgeBottom, XlLineStyle.xlLineStyleNone, curWorksheetIndex);
                    }

                    excel.SetCellValue(quantity.QuantityGross, iter, quantityGrossCol, curWorksheetIndex);
                    excel.SetCellValue(quantity.QuantityDeduction, iter, quantityDeductionCol, curWorksheetIndex);
                    // QuantityValue was rewritten from a double earlier in this loop, so parsing
                    // it back succeeds.
                    excel.SetCellValue(double.Parse(quantity.QuantityValue), numberFormat, iter, quantityCol, curWorksheetIndex);
                    excel.SetCellValue(quantity.ElementID, iter, elementIDCol, curWorksheetIndex);
                    excel.SetCellValue(quantity.Side, iter, sideCol, curWorksheetIndex);
                    // Only adhocs mapped to a settings column are written, each in its own column.
                    foreach(Adhoc adhoc in quantity.AdhocAttributesFiltered)
                        excel.SetCellValue(adhoc.Value, iter, adhoc.Column, curWorksheetIndex);
                    excel.SetCellValue(quantity.StationMin, iter, stationMinCol, curWorksheetIndex);
                    excel.SetCellValue("to", iter, stationToCol, curWorksheetIndex);
                    excel.SetCellValue(quantity.StationMax, iter, stationMaxCol, curWorksheetIndex);

                    // Increment
                    if(iter == worksheetEndRow) {
                        iter = worksheetStartRow;
                        curWorksheetIndex++;
                    } else
                        iter++;
                }
            }

            // Wipe out *EXCESS* unused space
            if(iter != worksheetStartRow) { /* A page break after the last row otherwise */
                // Removes the unused rows under the last written row while keeping the sheet's end
                // row. Deleting at the same row each time works because every deletion shifts the
                // next row up; with iter 20 and end row 34, rows 20 to 33 go in 14 deletions.
                for(int i = iter; i <= (worksheetEndRow - 1); i++) {
                    excel.DeleteRow(iter, curWorksheetIndex); // Only call delete on-top of the row
                }
            }

            excel.Save();
            excel.Exit();
        }

        // Prunes quantities to match the filter
        private static void FilterByAdhoc(PayItem payItem, string adhocFilter) {
            // A null or blank filter keeps every quantity.
            if(adhocFilter == null || adhocFilter.Trim() == "") return;
            // The filter is split on colons and commas into trimmed parts: the first part names
            // the adhoc attribute and the remaining parts are the accepted values.
            string[] parts = BBRegEx.Matches(adhocFilter, "[^:,]*", a => a.Trim());
            // A filter with a key but no values does not filter.
            if(parts.Length < 2) return;
            string key = parts[0];

            // A quantity survives only when it has the attribute and its value equals one of the
            // listed values exactly. For a key COLOR with values RED and BLUE, a quantity whose
            // COLOR is GREEN, or that has no COLOR at all, is removed.
            for(int i = 0; i < payItem.Quantities.Count; i++) {
                Quantity quantity = payItem.Quantities[i];

                Adhoc adhoc;
                bool success = quantity.AdhocAttributes.TryGetValue(key, out adhoc);

                bool match = true;
                if(success)
                    for(int j = 1; j < parts.Length; j++)
                        if(parts[j] == adhoc.Value)
                            match = false;

                if(match) {
                    payItem.Quantities.Remove(quantity);
                    // Stepping the index back keeps it on the element that moved into the removed
                    // slot.
                    i--;
                }
            }
        }

        // Prunes quantities to match the filter
        private static void FilterByAdhocs(List<PayItem> payItems, Dictionary<string, string> adhocFilter) {
            foreach(PayItem payItem in payItems) {
                string adhoc = "";
                adhocFilter.TryGetValue(payItem.Name, out adhoc);
                if(adhoc == null) adhoc = "";
                if(adhoc.Trim() == "") continue;

                string[] parts = BBRegEx.Matches(adhoc, "[^:,]*", a => a.Trim());
                string key = parts[0];
                if(parts.Length <= 1) continue;

                for(int i = 0; i < payItem.Quantities.Count; i++) {
                    Quantity quantity = payItem.Quantities[i];

                    Adhoc quantityAdhoc;
                    bool success = quantity.AdhocAttributes.TryGetValue(key, out quantityAdhoc);

                    bool match = true;
                    if(success)
                        for(int j = 1; j < parts.Length; j++)
                            if(parts[j] == quantityAdhoc.Value)
                                match = false;

                    if(match) {
                        payItem.Quantities.Remove(quantity);
                        i--;
                    }
                }
            }

            // Remove payItems which have no quantities
            payItems.RemoveAll(a => a.Quantities.Count == 0);
        }

        // Prunes quantities to match the filter
        private static void FilterByAdhocs(List<PayItem> payItems, List<KeyValuePair<string, string>> adhocFilter) {
            // Pairs filters with pay items by walking both lists, sorted by name, in one pass. The
            // sorted list holds the same PayItem objects, so filtering through it changes the
            // items in payItems, and the final RemoveAll acts on the caller's list.
            List<PayItem> sortedPayItems = payItems.OrderBy(a => a.Name).ToList();
            adhocFilter = adhocFilter.OrderBy(a => a.Key).ToList();

            // Optimization for ordered pay items to use a less CPU intensive single pass comparison.
            for(int adhocIter = 0, payIter = 0; payIter < sortedPayItems.Count; payIter++) {
                PayItem payItem = sortedPayItems[payIter];

                // Filters whose name sorts before the current pay item are skipped; a filter
                // naming a later pay item stops the inner loop so that pay item can use it. A
                // matching filter is applied and then consumed.
                while(adhocIter < adhocFilter.Count) {
                    KeyValuePair<string, string> adhoc = adhocFilter[adhocIter];
                    int retVal = adhoc.Key.CompareTo(payItem.Name);
                    if(retVal == 0) {
                        FilterByAdhoc(payItem, adhoc.Value);
                        adhocIter += 1;
                        break;
                    }
                    if(retVal == -1) {
                        // Keep going
                    } else if(retVal == 1) {
                        break; // Get the next payItem
                    }
                    adhocIter += 1;
                }
            }

            // Remove payItems which have no quantities
            payItems.RemoveAll(a => a.Quantities.Count == 0);
        }

        // Round the value to the proper format
        // Does not work for U/S or EA
        private static double GetQuantityValue(Quantity q, string numberFormat) {
            // Parses the stored text and rounds away from zero to the number of decimals in the
            // format, up to three; any other format returns the value unrounded. With format 0,
            // 2.5 gives 3 and -2.5 gives -3. double.Parse throws on non-numeric text, such as a
            // gross value that ApplyDeduction passed through unchanged.
            double value = double.Parse(q.QuantityValue);
            switch(numberFormat) {
                case "0":
                value = System.Math.Round(value, 0, System.MidpointRounding.AwayFromZero);
                break;
                case "0.0":
                value = System.Math.Round(value, 1, System.MidpointRounding.AwayFromZero);
                break;
                case "0.00":
                value = System.Math.Round(value, 2, System.MidpointRounding.AwayFromZero);
                break;
                case "0.000":
                value = System.Math.Round(value, 3, System.MidpointRounding.AwayFromZero);
                break;
            }
            return value;
        }

        private static double GetQuantitySubTotal(int start, int finish, List<Quantity> quantities, string numberFormat) {
            // Sums QuantityValue from start to finish inclusive, then rounds the sum once with the
            // same rule as GetQuantityValue. A finish below start, as with an empty list, gives 0.
            double value = 0.0;
            for(int i = start; i <= finish; i++) {
                value += double.Parse(quantities[i].QuantityValue);
            }

            switch(numberFormat) {
                case "0":
                value = System.Math.Round(value, 0, System.MidpointRounding.AwayFromZero);
                break;
                case "0.0":
                value = System.Math.Round(value, 1, System.MidpointRounding.AwayFromZero);
                break;
                case "0.00":
                value = System.Math.Round(value, 2, System.MidpointRounding.AwayFromZero);
                break;
                case "0.000":
                value = System.Math.Round(value, 3, System.MidpointRounding.AwayFromZero);
                break;
            }
            return value;
        }

        // Number format for Excel
        private static string getNumberFormat(string unit, int additionalDecimalPlaces) {
            // Builds an Excel format of 0 followed by as many decimal places as the unit's
            // precision in the settings, plus additionalDecimalPlaces for units other than NM, GM,
            // EA and AS. Unit lf with precision 2 and one extra place gives 0.000; unit EA with
            // precision 0 gives 0 whatever the extra places.
            int decimalPlaces = 0;
            // The unit is trimmed and uppercased to form the element name under UnitPrecision, so
            // the settings have to hold unit elements in upper case.
            unit = unit.Trim().ToUpper();
            string places = XmlHelper.GetInnerText(Application.Settings.Peltelin.Doc, "//UnitPrecision/" + unit);
            if(places != "") {
                // An unparsable precision leaves decimalPlaces at 0, since TryParse sets its out
                // value to 0 on failure.
                int.TryParse(places, out decimalPlaces);
            }

            if(unit != "NM" && unit != "GM" && unit != "EA" && unit != "AS")
                decimalPlaces += additionalDecimalPlaces;

            string numberFormat = "0";
            if(decimalPlaces > 0) {
                numberFormat += ".";
                for(int i = 0; i < decimalPlaces; i++) {
                    numberFormat += "0";
                }
            }
            return numberFormat;
        }

        private static int GetColumn(string source, XmlDocument doc) {
            // Finds the Column node whose source attribute equals source and converts its name
            // attribute with ExcelDocument.GetColNum; -1 means the column is not configured.
            XmlNode column = doc.SelectSingleNode("//Column[@source='" + source + "']");
            if(column == null) {
                return -1;
            }

            string colStr = XmlHelper.GetAttributeValue(column, "name");
            return ExcelDocument.GetColNum(colStr);
        }

        // returns [ adhoc name, column name ]
        private static Dictionary<string, string> GetAdhocs(XmlDocument doc) {
            // Maps each adhoc attribute name to the worksheet column named for it; Dictionary.Add
            // throws ArgumentException if two columns name the same adhoc.
            XmlNodeList columns = doc.SelectNodes("//Column[@source='Adhoc']");
            Dictionary<string, string> adhocNames = new Dictionary<string, string>();
            foreach(XmlNode column in columns) {
                string name = XmlHelper.GetAttributeValue(column, "name");
                string adhoc = XmlHelper.GetAttributeValue(column, "adhoc");
                adhocNames.Add(adhoc, name);
            }
            return adhocNames;
        }

        private static List<PayItem> GetPayItems(string accessPath, XmlDocument settings, string[] payItemNames, bool uppercase) {
            // Opens one Jet OLE DB connection for all pay items and closes it in finally even if a
            // query throws. Names with no PAYITEM row are skipped, so the result follows
            // payItemNames minus the misses.
            List<PayItem> payItems = new List<PayItem>();

            string accessConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + accessPath;
            OleDbConnection con = new OleDbConnection(accessConnectionString);
            con.Open();
            try {
                foreach(string name in payItemNames) {
                    PayItem payItem = GetPayItem(name, settings, con, uppercase);
                    if(payItem != null) payItems.Add(payItem);
                }
            } finally {
                con.Close();
            }

            return payItems;
        }

        private static string useUppercase(string text, bool uppercase) {
            // ToUpper uses the current culture.
            if(uppercase) {
                return text.ToUpper();
            } else {
                return text;
            }
        }

        private static PayItem GetPayItem(string payItemName, XmlDocument settings, OleDbConnection con, bool uppercase) {
            // Looks up one pay item by name, then loads its quantities with side, stations, adhoc
            // attributes and element ID. Returns null when the PAYITEM table has no row for the
            // name. The returned PayItem's ID comes from the constructor counter, not from
            // PAYITEM_ID.
            PayItem payItem = new PayItem();
            payItem.Name = payItemName;

            // Get a list of XML Adhoc names, to translate names into columns.
            Dictionary<string, string> adhocNames = GetAdhocs(settings);

            string payItemID = "";

            OleDbCommand payItemCommand = new OleDbCommand("SELECT * FROM PAYITEM WHERE PAYITEM_NAME=?", con);
            // The name goes in as a positional parameter, since OLE DB matches ? markers by order;
            // a null name is sent as an empty string.
            payItemCommand.Parameters.AddWithValue("@name", payItemName ?? "");
            OleDbDataReader results = payItemCommand.ExecuteReader();
            if(results != null) {
                // Only the first matching row is read; further rows with the same name are
                // ignored.
                if(results.Read()) {
                    payItemID = useUppercase(results["PAYITEM_ID"].ToString(), uppercase);
                    payItem.Description = useUppercase(results["PAYITEM_DESCRIPTION"].ToString(), uppercase);
                    payItem.Unit = useUppercase(results["PAYITEM_UNIT"].ToString(), uppercase);
                }

                results.Close();
            }

            // An empty ID means no PAYITEM row was read.
            if(payItemID == "") {
                return null;
            }

            results = Query("SELECT * FROM QUANTITY WHERE QUANTITY_PAYITEM_ID=" + payItemID, con);
            if(results != null) {

                while(results.Read()) {
                    // Any exception while building one quantity skips that quantity and moves to
                    // the next row. This covers an unparsable absolute station, a repeated
                    // equality region, and two adhoc attributes with the same name.
                    try {
                        Quantity quantity = new Quantity();
                        string computedValue = results["QUANTITY_COMPUTED_VALUE"].ToString();
                        string deductionValue = results["QUANTITY_DEDUCTION_VALUE"].ToString();
                        string minOffset = results["QUANTITY_MIN_OFFSET"].ToString();
                        string maxOffset = results["QUANTITY_MAX_OFFSET"].ToString();
                        // QuantityValue is the net amount used for totals; gross and deduction are
                        // kept as read for their own columns.
                        quantity.QuantityValue = ApplyDeduction(computedValue, deductionValue);
                        quantity.QuantityGross = computedValue;
                        quantity.QuantityDeduction = deductionValue;

                        // TryParse leaves 0 for an unparsable offset. Offsets -10 to -2 give LT, 3
                        // to 8 give RT, and -4 to 4 give LT/RT; 0 to 5 also gives LT/RT because
                        // neither test passes.
                        double minVal = 0;
                        double.TryParse(minOffset, out minVal);
                        double maxVal = 0;
                        double.TryParse(maxOffset, out maxVal);
                        string side = "LT/RT";
                        if(minVal > 0 || maxVal < 0) {
                            if(maxVal < 0) {
                                side = "LT";
                            } else {
                                side = "RT";
                            }
                        }
                        quantity.Side = side;
                        SetStation(quantity, results, con);
                        SetAdhoc(quantity, adhocNames, results, con, uppercase);

                        // Get the element ID (only one)
                        OleDbDataReader elementResults = Query("SELECT * FROM ELEMENT WHERE ELEMENT_QUANTITY_ID=" + results["QUANTITY_ID"].ToString(), con);
                        // With no ELEMENT row for the quantity, ElementID stays empty.
                        if(elementResults != null) {
                            if(elementResults.Read()) {
                                quantity.ElementID = elementResults["ELEMENT_NATIVE_ID"].ToString();
                            }

                            elementResults.Close();
                        }
                        payItem.Quantities.Add(quantity);
                    } catch {
                        continue;
                    }
                }
                results.Close();
            }
            return payItem;
        }

        private static string ApplyDeduction(string quantity, string deduction) {
            // Returns gross minus deduction as text, so 12.5 and 2 give 10.5. If either text fails
            // to parse, such as an empty deduction, the gross text is returned unchanged.
            double qty = 0.0;
            bool qtyPassed = double.TryParse(quantity, out qty);
            double qtyDed = 0.0;
            bool qtyDedPassed = double.TryParse(deduction, out qtyDed);
            if(!qtyPassed || !qtyDedPassed)
                return quantity;
            return (qty - qtyDed).ToString();
        }

        private static void SetAdhoc(Quantity q, Dictionary<string, string> adhocs, OleDbDataReader qtyRows, OleDbConnection con, bool uppercase) {
            // Reads every adhoc attribute of the quantity. All of them go into AdhocAttributes for
            // filtering and sorting; only those named in the settings Column map also go into
            // AdhocAttributesFiltered, with their column, for writing.
            OleDbDataReader results = Query("SELECT * FROM ADHOC_ATTRIBUTE WHERE ADHOC_ATTRIBUTE_QUANTITY_ID=" + qtyRows["QUANTITY_ID"].ToString(), con);
            if(results == null) return;

            while(results.Read()) {
                string name = useUppercase(results["ADHOC_ATTRIBUTE_NAME"].ToString(), uppercase);
                string type = useUppercase(results["ADHOC_ATTRIBUTE_TYPE"].ToString(), uppercase);
                string value = "";

                // Type 1 reads the string value and type 2 the numeric value. Any other type
                // prefers the numeric value and falls back to the string value when the numeric
                // text is empty, setting the type to match.
                if(type == "1")
                    value = useUppercase(results["ADHOC_ATTRIBUTE_STRING_VALUE"].ToString(), uppercase);
                else if(type == "2")
                    value = useUppercase(results["ADHOC_ATTRIBUTE_NUMERIC_VALUE"].ToString(), uppercase);
                else {
                    type = "2";
                    value = useUppercase(results["ADHOC_ATTRIBUTE_NUMERIC_VALUE"].ToString(), uppercase);
                    if(value == "") {
                        value = useUppercase(results["ADHOC_ATTRIBUTE_STRING_VALUE"].ToString(), uppercase);
                        type = "1";
                    }
                }

                Adhoc adhoc = new Adhoc();
                adhoc.Name = name;
                adhoc.Value = value;
                // IsNumber decides whether CompareAdhoc compares this attribute as a number.
                adhoc.IsNumber = type == "1" ? false : true;
                // Dictionary.Add throws on a repeated name, and GetPayItem's catch then drops the
                // whole quantity.
                q.AdhocAttributes.Add(name, adhoc);

                // Filter to the ones we actually care about showing:
                string xmlName = "";
                bool success = adhocs.TryGetValue(name, out xmlName);
                if(!success) continue;
                adhoc.Column = ExcelDocument.GetColNum(xmlName);
                q.AdhocAttributesFiltered.Add(adhoc);
            }
            results.Close();
        }

        private static void SetStation(Quantity q, OleDbDataReader qtyRows, OleDbConnection con) {
            // Converts the quantity's absolute min and max stations into stations within the
            // equality regions of its chain. Regions are read in ascending order; at each region
            // the running value is shifted by that region's beginning minus the previous region's
            // end, and the first region whose end is at or above the shifted value is kept.
            double beg = 0.0;
            double end = 0.0;
            double prevEnd = 0.0;
            int begRegion = 1;
            int endRegion = 1;
            int itRegion = 1;
            int prevRegion = 0;
            bool begEqualityFound = false;
            bool endEqualityFound = false;

            // Get the absolute station bounds
            double minVal = double.Parse(qtyRows["QUANTITY_MIN_ABSOLUTE_STATION"].ToString());
            // double.Parse throws on a missing or non-numeric station.
            double maxVal = double.Parse(qtyRows["QUANTITY_MAX_ABSOLUTE_STATION"].ToString());

            //First: Get Equality
            string chainID = qtyRows["QUANTITY_CHAIN_ID"].ToString();
            OleDbDataReader equalityResults = Query("SELECT * FROM EQUALITY WHERE EQUALITY_CHAIN_ID=" + chainID + " ORDER BY EQUALITY_REGION ASC", con);
            if(equalityResults != null) {
                while(equalityResults.Read()) {
                    beg = double.Parse(equalityResults["EQUALITY_BEGINNING_STATION"].ToString());
                    end = double.Parse(equalityResults["EQUALITY_ENDING_STATION"].ToString());
                    // If the region text fails to parse, itRegion keeps the previous row's value;
                    // after the first row that equals prevRegion, so the duplicate check throws.
                    try {
                        itRegion = int.Parse(equalityResults["EQUALITY_REGION"].ToString());
                    } catch {
                    }
                    if(itRegion < 1) {
                        itRegion = 1;
                    }
                    // Regions must rise strictly; a repeated region, or two rows both clamped to
                    // 1, throws and ends the conversion.
                    if(itRegion <= prevRegion) {
                        throw new System.Exception("Duplicate region definition in equality table.");
                    }

                    if(!begEqualityFound) {
                        // Worked example: region 1 runs 0 to 1000 and region 2 runs 2000 to 3000.
                        // An absolute station of 1200 stays 1200 in region 1, past its end of
                        // 1000; in region 2 it becomes 1200 - 1000 + 2000 = 2200, within 3000, so
                        // the start is station 2200 in region 2.
                        minVal = minVal - prevEnd + beg;
                        if(minVal <= end) {
                            begRegion = itRegion;
                            begEqualityFound = true;
                        }
                    }

                    // The end station is shifted the same way on its own track, so a quantity can
                    // start and end in different regions.
                    if(!endEqualityFound) {
                        maxVal = maxVal - prevEnd + beg;
                        if(maxVal <= end) {
                            endRegion = itRegion;
                            endEqualityFound = true;
                        }
                    }

                    prevRegion = itRegion;
                    prevEnd = end;
                }
                equalityResults.Close();
            }

            // Get the final minVal and maxVal
            q.StationMinValue = System.Math.Round(minVal, 2);
            // The numeric values and regions are kept for sorting. With no equality rows both
            // regions stay 1 and the stations stay absolute.
            q.StationMinRegion = begRegion;

            q.StationMaxValue = System.Math.Round(maxVal, 2);
            q.StationMaxRegion = endRegion;

            // Get the strings
            q.StationMin = GetStationFormat(minVal, begRegion);
            q.StationMax = GetStationFormat(maxVal, endRegion);
        }

        private static string GetStationFormat(double station, int equalityRegion) {
            // Formats a station as hundreds plus remainder: 2200 gives 2200.00, then 22+00.00, and
            // region 2 appends R2 to give 22+00.00 R2. The 000.00 format keeps at least three
            // integer digits, so 5.5 becomes 0+05.50. Region 1 gets no suffix.
            string val = station.ToString("000.00");
            string[] parts = val.Split(new char[] { '.' });
            string highPart = parts[0];
            string normalized = highPart.Substring(0, highPart.Length - 2) + "+" + highPart[highPart.Length - 2] + highPart[highPart.Length - 1] + "." + parts[1];

            if(equalityRegion > 1) {
                normalized += " R" + equalityRegion;
            }

            return normalized;
        }

        private static OleDbDataReader Query(string query, OleDbConnection con) {
            // Returns an open reader on con; the caller has to Close it.
            OleDbCommand com = new OleDbCommand(query, con);
            return com.ExecuteReader();
        }

        //=========================================================================================
        // Unique Column Report
        //

        internal static void RunReportUniqueColumn(string templateExcelPath, string outputExcelPath, string xmlPath, string accessPath, bool uppercase) {
            // Create base copy of just the headers from the template for working in.
            Application.FileCopy(templateExcelPath, outputExcelPath, true);
            // Unique-column report: each pay item gets its own column, named by a header cell in
            // the template, and each quantity gets its own row. Rows fill the first worksheet,
            // then the second worksheet and copies of it, with each pay item column getting a
            // subtotal under every sheet it reaches and a grand total on the first sheet. Columns
            // whose pay items end up with no quantities are deleted, and the second sheet is
            // removed when everything fits on the first.
            ExcelDocument excel = new ExcelDocument();
            excel.Load(outputExcelPath);
            XmlDocument xmlSettings = new XmlDocument();
            xmlSettings.Load(xmlPath);

            // Populate nodes for primary excel sheets
            XmlNode tableNode = xmlSettings.SelectSingleNode("//Worksheet1");
            // Worksheet1 is the first page layout and Worksheet2 the continuation layout; their
            // row ranges may differ.
            string worksheetName = XmlHelper.GetAttributeValue(tableNode, "name");
            int worksheetStartRow = int.Parse(XmlHelper.GetAttributeValue(tableNode, "startRow"));
            int worksheetEndRow = int.Parse(XmlHelper.GetAttributeValue(tableNode, "endRow"));

            tableNode = xmlSettings.SelectSingleNode("//Worksheet2");
            string worksheetSecondName = XmlHelper.GetAttributeValue(tableNode, "name");
            int worksheetSecondStartRow = int.Parse(XmlHelper.GetAttributeValue(tableNode, "startRow"));
            int worksheetSecondEndRow = int.Parse(XmlHelper.GetAttributeValue(tableNode, "endRow"));

            tableNode = xmlSettings.SelectSingleNode("//WorksheetNaming");
            string worksheetBaseName = XmlHelper.GetAttributeValue(tableNode, "name");
            int worksheetStartSuffix = int.Parse(XmlHelper.GetAttributeValue(tableNode, "startSuffix"));

            tableNode = xmlSettings.SelectSingleNode("//PayItems");
            // row is the header row holding pay item names; columns is a comma-separated list of
            // the columns to read them from.
            string payItemsRow = XmlHelper.GetAttributeValue(tableNode, "row");
            string payItemsColumns = XmlHelper.GetAttributeValue(tableNode, "columns");

            int stationMinCol = GetColumn("StationMin", xmlSettings);
            int stationToCol = GetColumn("StationTo", xmlSettings);
            int stationMaxCol = GetColumn("StationMax", xmlSettings);
            int sideCol = GetColumn("Side", xmlSettings);
            int elementIDCol = GetColumn("ElementID", xmlSettings);

            // Maps PayItem.ID, the constructor counter, to the worksheet column whose header named
            // that pay item.
            Dictionary<int, int> payItemIDdCol = new Dictionary<int, int>();

            // Pay item names
            List<XmlPayItem> xmlPayItems;
            // Names are read from the copied workbook, so the template's header cells decide which
            // pay items appear.
            string[] payItemNames = GetPayItemNames(payItemsRow, payItemsColumns, excel, xmlSettings, out xmlPayItems);

            List<PayItem> payItems = GetPayItems(accessPath, xmlSettings, payItemNames, uppercase);

            // Pairs each loaded pay item with the header column of the same name, recording its
            // column and applying that column's adhoc filter.
            foreach(JoinedPayItem<PayItem, XmlPayItem> res in payItems.SingleJoin(xmlPayItems, a => a.Name, a => a.Name, (pay, xml) => new JoinedPayItem<PayItem, XmlPayItem>(pay, xml))) {
                payItemIDdCol[res.Pay.ID] = res.Xml.Col;
                FilterByAdhoc(res.Pay, res.Xml.AdhocFilter);
            }

            // Done after the join so filtered-out pay items take no rows; their columns are
            // removed at the end.
            payItems.RemoveAll(a => a.Quantities.Count == 0);
            payItems = SortPayitems(payItems, xmlSettings);

            // Calculate the needed sheets
            int quantities = 0;
            foreach(PayItem pay in payItems)
                quantities += pay.Quantities.Count;

            int totalRows = worksheetSecondEndRow - worksheetSecondStartRow + 1;
            int worksheetIndex = excel.GetWorksheetIndex(worksheetName);
            int worksheetSecondIndex = excel.GetWorksheetIndex(worksheetSecondName);
            int worksheetLastIndex = worksheetSecondIndex + 1;

            // The first sheet's rows are subtracted first, and every further full block of
            // continuation rows adds a copy of the second sheet. With 20 rows on the first sheet,
            // 30 on the second and 75 quantities, 55 remain, one copy is made, and 25 remain, so
            // the sheets are first, second and one copy.
            quantities -= (worksheetEndRow - worksheetStartRow + 1);

            while(quantities > totalRows) {
                excel.CopyWorksheet(worksheetSecondIndex, worksheetLastIndex, worksheetBaseName + worksheetStartSuffix);
                worksheetStartSuffix += 1;
                worksheetLastIndex += 1;
                quantities -= totalRows;
            }
            // worksheetLastIndex now indexes the last sheet in use; the column removal at the end
            // walks every sheet up to it.
            worksheetLastIndex -= 1;

            int iter = worksheetStartRow;
            int curEndRow = worksheetEndRow;
            int curWorksheetIndex = worksheetIndex;
            UnitFilter filter = new UnitFilter();
            foreach(PayItem payItem in payItems) {
                // Rows are shared by all pay items: each quantity takes the next row, and on that
                // row only its own pay item's column gets a value.
                int col = 0;
                payItemIDdCol.TryGetValue(payItem.ID, out col);

                // Calculate number format from precision settings
                string numberFormat = getNumberFormat(payItem.Unit, 1);

                // firstQuantity marks this pay item's first quantity on the current sheet, so each
                // sheet's subtotal covers only the rows on that sheet.
                int firstQuantity = 0;

                for(int i = 0; i < payItem.Quantities.Count; i++) {
                    Quantity quantity = payItem.Quantities[i];
                    quantity.ElementID = filter.FilterElementID(payItem.Unit, quantity.ElementID);

                    // Write excel stuff
                    excel.SetCellValue(quantity.StationMin, iter, stationMinCol, curWorksheetIndex);
                    excel.SetCellValue("to", iter, stationToCol, curWorksheetIndex);
                    excel.SetCellValue(quantity.StationMax, iter, stationMaxCol, curWorksheetIndex);
                    excel.SetCellValue(quantity.Side, iter, sideCol, curWorksheetIndex);
                    excel.SetCellValue(quantity.ElementID, iter, elementIDCol, curWorksheetIndex);
                    // The stored value is rounded in place, so later subtotals and the grand total
                    // sum rounded values.
                    double formattedQuantity = GetQuantityValue(quantity, numberFormat);
                    quantity.QuantityValue = formattedQuantity.ToString();
                    excel.SetCellValue(formattedQuantity, numberFormat, iter, col, curWorksheetIndex);

                    foreach(Adhoc attrib in quantity.AdhocAttributesFiltered)
                        excel.SetCellValue(attrib.Value, iter, attrib.Column, curWorksheetIndex);

                    iter += 1;
                    // When a sheet fills, this pay item's subtotal for that sheet goes one row
                    // below the sheet's end row (the first sheet's or the continuation layout's),
                    // and writing moves to the next sheet's start row.
                    if(iter > curEndRow) {
                        double subtotal = GetQuantitySubTotal(firstQuantity, i, payItem.Quantities, numberFormat);
                        int subrow = (curWorksheetIndex == worksheetIndex) ? (worksheetEndRow + 1) : (worksheetSecondEndRow + 1);
                        excel.SetCellValue(subtotal, numberFormat, subrow, col, curWorksheetIndex);

                        firstQuantity = i + 1;
                        iter = worksheetSecondStartRow;
                        curEndRow = worksheetSecondEndRow;
                        curWorksheetIndex += 1;
                    }
                }

                // Writes the subtotal for the pay item's rows on the sheet where it ended; skipped
                // when its last quantity exactly filled a sheet, since that subtotal is already
                // written.
                if(firstQuantity < payItem.Quantities.Count) {
                    double subtotal = GetQuantitySubTotal(firstQuantity, (payItem.Quantities.Count - 1), payItem.Quantities, numberFormat);
                    int subrow = (curWorksheetIndex == worksheetIndex) ? (worksheetEndRow + 1) : (worksheetSecondEndRow + 1);
                    excel.SetCellValue(subtotal, numberFormat, subrow, col, curWorksheetIndex);
                }
            }

            // Wipe out *EXCESS* unused space
            if(iter != worksheetSecondStartRow) { /* A page break after the last row otherwise */
                // Deletes the unused rows under the last written row on the last sheet, keeping
                // its end row, so the subtotal row that follows moves up. On the first sheet
                // worksheetEndRow drops by the count so the grand total row follows the move.
                int endRow = (curWorksheetIndex == worksheetIndex) ? worksheetEndRow : worksheetSecondEndRow;
                int count = 0;
                for(int i = iter; i <= (endRow - 1); i++) {
                    excel.DeleteRow(iter, curWorksheetIndex); // Only call delete on-top of the row
                    count += 1;
                }
                if(curWorksheetIndex == worksheetIndex) {
                    worksheetEndRow -= count;
                }
            }

            foreach(PayItem payItem in payItems) {
                // Write the grand total
                string numberFormat = getNumberFormat(payItem.Unit, 0);
                int col = -1;
                payItemIDdCol.TryGetValue(payItem.ID, out col);

                // The grand total goes two rows below the first sheet's end row, one below its
                // subtotal row, at unit precision.
                int row = worksheetEndRow + 2;
                double subtotal = GetQuantitySubTotal(0, payItem.Quantities.Count - 1, payItem.Quantities, numberFormat);
                excel.SetCellValue(subtotal, numberFormat, row, col, worksheetIndex);
            }

            // For each header column whose pay item has no remaining quantities or no database
            // row, collects its header cell on every sheet in use. All ranges are gathered before
            // any column is deleted.
            List<Range> removalRanges = new List<Range>();
            for(int i = 0; i < xmlPayItems.Count; i++) {
                XmlPayItem xmlPayItem = xmlPayItems[i];
                bool found = false;
                foreach(PayItem payItem in payItems) {
                    if(payItemIDdCol[payItem.ID] == xmlPayItem.Col) {
                        found = true;
                        break;
                    }
                }
                if(!found) {
                    int col = xmlPayItem.Col;
                    int payItemsRowInt = int.Parse(payItemsRow);
                    for(int j = worksheetIndex; j <= worksheetLastIndex; j++) {
                        removalRanges.Add(excel.GetCell(payItemsRowInt, col, j));
                    }
                }
            }

            foreach(Range curRange in removalRanges) {
                // Deleting the entire column of the merge area removes a merged header block
                // whole; both COM references are released right after so Excel does not keep them
                // alive.
                Range mergedAreaRange = curRange.MergeArea;
                mergedAreaRange.EntireColumn.Delete(System.Type.Missing);
                System.Runtime.InteropServices.Marshal.ReleaseComObject(curRange);
                System.Runtime.InteropServices.Marshal.ReleaseComObject(mergedAreaRange);
            }

            // If every row fit on the first sheet, the unused continuation layout is deleted.
            if(curWorksheetIndex == worksheetIndex) {
                excel.DeleteWorksheet(worksheetSecondIndex);
            }

            excel.Save();
            excel.Exit();
        }

        /// <summary>
        /// One pay item column from the template header: the name read from the cell, its column
        /// number, and the adhoc filter of the PayItem node for that column.
        /// </summary>
        private class XmlPayItem {
            public string Name = "";
            public int Col = 0;
            public string AdhocFilter = "";
        }

        private static string[] GetPayItemNames(string payRow, string payCols, ExcelDocument excel, XmlDocument xmlDoc, out List<XmlPayItem> xmlPayItems) {
            // Splits the configured columns on commas. Each column's header cell in payRow gives a
            // pay item name, and the PayItem node whose column attribute matches the column text
            // gives its adhoc filter. Names keep the order of the column list.
            string[] payCol = new string[] { payCols };
            if(payCols.Contains(","))
                payCol = payCols.Split(new char[] { ',' });

            List<string> names = new List<string>();
            xmlPayItems = new List<XmlPayItem>();

            foreach(string s in payCol) {
                int col = ExcelDocument.GetColNum(s);
                int row = int.Parse(payRow);
                string colName = excel.GetCellValue(row, col);
                names.Add(colName);

                // Get the adhoc filter for this column.
                XmlNode payNode = xmlDoc.SelectSingleNode("//PayItem[@column='" + s + "']");
                // The column text is matched as written, so it must appear the same way in the
                // column attribute.
                string filter = XmlHelper.GetAttributeValue(payNode, "adhoc");

                XmlPayItem xmlPayItem = new XmlPayItem();
                xmlPayItem.AdhocFilter = filter;
                xmlPayItem.Name = colName;
                xmlPayItem.Col = col;
                xmlPayItems.Add(xmlPayItem);
            }

            return names.ToArray();
        }

        // returns [ pay item name, adhoc filter ]
        private static Dictionary<string, string> GetAdhocFilter(XmlNodeList payitems, Dictionary<string, int> payCols) {
            Dictionary<int, string> colNames = new Dictionary<int, string>();
            Dictionary<string, string> adhocFilter = new Dictionary<string, string>();

            foreach(KeyValuePair<string, int> payCol in payCols) {
                colNames[payCol.Value] = payCol.Key;
            }

            foreach(XmlNode payitem in payitems) {
                string column = XmlHelper.GetAttributeValue(payitem, "column");
                string name = "";
                bool success = colNames.TryGetValue(ExcelDocument.GetColNum(column), out name);
                if(!success || name == null || name.Trim() == "") continue;
                adhocFilter[name] = XmlHelper.GetAttributeValue(payitem, "adhoc");
            }

            return adhocFilter;
        }

        /// <summary>
        /// Loads whole tables into dictionaries keyed by database ID and links them: quantities to
        /// their pay item and boundary, and adhocs to their quantity.
        /// </summary>
        private class Context {
            public void Populate(string accessPath) {
                // The four loads must run in this order, since each later table looks up rows
                // added by an earlier one.
                IterateResults(accessPath, "SELECT * FROM BOUNDARY", (r, c) => {
                    CreateBoundary(r);
                });
                IterateResults(accessPath, "SELECT * FROM PAYITEM", (r, c) => {
                    CreatePayItem(r);
                });
                IterateResults(accessPath, "SELECT * FROM QUANTITY", (r, c) => {
                    CreateQuantity(r, c, Uppercase);
                });
                IterateResults(accessPath, "SELECT * FROM ADHOC_ATTRIBUTE", (r, c) => {
                    CreateAdhoc(r);
                });
            }

            /// <summary>
            /// Keyed by database ID; a row repeating an ID replaces the earlier entry.
            /// </summary>
            public Dictionary<int, PayItem> PayItems = new Dictionary<int, PayItem>();
            public Dictionary<int, Boundary> Boundaries = new Dictionary<int, Boundary>();
            public Dictionary<int, Quantity> Quantities = new Dictionary<int, Quantity>();
            public Dictionary<int, Adhoc> AdhocAttributes = new Dictionary<int, Adhoc>();
            /// <summary>
            /// Applied to every string read through GetString, including names and units.
            /// </summary>
            public bool Uppercase = false;

            /**
             * Actual Methods to fill the context in
             */
            private void CreateBoundary(OleDbDataReader result) {
                Boundary boundary = new Boundary();

                boundary.ID = GetInt("BOUNDARY_ID", result);
                boundary.Name = GetString("BOUNDARY_NAME", result);
                boundary.Number = GetInt("BOUNDARY_NUMBER", result);
                boundary.Type = GetInt("BOUNDARY_TYPE", result);

                Boundaries[boundary.ID] = boundary;
            }

            private void CreatePayItem(OleDbDataReader result) {
                PayItem payItem = new PayItem();

                // The database ID overwrites the constructor counter, so these PayItems are keyed
                // and identified by PAYITEM_ID.
                payItem.ID = GetInt("PAYITEM_ID", result);
                payItem.Description = GetString("PAYITEM_DESCRIPTION", result);
                payItem.Unit = GetString("PAYITEM_UNIT", result);
                payItem.Name = GetString("PAYITEM_NAME", result);

                PayItems[payItem.ID] = payItem;
            }

            private void CreateQuantity(OleDbDataReader result, OleDbConnection con, bool uppercase) {
                Quantity quantity = new Quantity();

                string computedValue = GetString("QUANTITY_COMPUTED_VALUE", result);
                string deductionValue = GetString("QUANTITY_DEDUCTION_VALUE", result);
                string minOffset = GetString("QUANTITY_MIN_OFFSET", result);
                string maxOffset = GetString("QUANTITY_MAX_OFFSET", result);
                quantity.QuantityValue = ApplyDeduction(computedValue, deductionValue);
                quantity.QuantityGross = computedValue;
                quantity.QuantityDeduction = deductionValue;

                // Here unparsable offsets throw, and the side rules differ from GetPayItem: -10 to
                // -2 gives LT, 3 to 8 gives RT and -4 to 4 gives LT/RT, while a range touching 0
                // at one end, such as 0 to 5, leaves Side empty. Nothing here is caught, so an
                // exception ends Populate.
                double minVal = double.Parse(minOffset);
                double maxVal = double.Parse(maxOffset);
                string side = "";
                if(maxVal < 0) side = "LT";
                if(minVal > 0) side = "RT";
                if(minVal < 0 && maxVal > 0) side = "LT/RT";
                quantity.Side = side;
                // The same row supplies the absolute stations and chain ID that SetStation reads.
                SetStation(quantity, result, con);

                int id = GetInt("QUANTITY_ID", result);
                OleDbDataReader elementResults = Query("SELECT * FROM ELEMENT WHERE ELEMENT_QUANTITY_ID=" + id.ToString(), con);
                if(elementResults != null) {
                    if(elementResults.Read()) {
                        quantity.ElementID = GetString("ELEMENT_NATIVE_ID", elementResults);
                    }

                    elementResults.Close();
                }

                quantity.ID = id;

                int payid = GetInt("QUANTITY_PAYITEM_ID", result);
                Quantities[quantity.ID] = quantity;
                // The dictionary indexer throws KeyNotFoundException when a quantity names a pay
                // item or boundary that was not loaded earlier.
                PayItems[payid].Quantities.Add(quantity);
                quantity.PayItem = PayItems[payid];

                int boundaryId = GetInt("QUANTITY_BOUNDARY_ID", result);
                Boundaries[boundaryId].Quantities.Add(quantity);
                quantity.Boundary = Boundaries[boundaryId];
            }

            private void CreateAdhoc(OleDbDataReader result) {
                string name = GetString("ADHOC_ATTRIBUTE_NAME", result);
                string type = GetString("ADHOC_ATTRIBUTE_TYPE", result);
                string value = "";

                if(type == "1")
                    value = GetString("ADHOC_ATTRIBUTE_STRING_VALUE", result);
                else if(type == "2")
                    value = GetString("ADHOC_ATTRIBUTE_NUMERIC_VALUE", result);
                else {
                    type = "2";
                    value = GetString("ADHOC_ATTRIBUTE_NUMERIC_VALUE", result);
                    if(value == "") {
                        value = GetString("ADHOC_ATTRIBUTE_STRING_VALUE", result);
                        type = "1";
                    }
                }

                int id = GetInt("ADHOC_ATTRIBUTE_ID", result);
                int qtyId = GetInt("ADHOC_ATTRIBUTE_QUANTITY_ID", result);

                Adhoc adhoc = new Adhoc();
                adhoc.ID = id;
                adhoc.Name = name;
                adhoc.Value = value;
                adhoc.IsNumber = type == "1" ? false : true;

                // An adhoc for an unknown quantity throws; a repeated name on one quantity
                // replaces the earlier value rather than throwing as in SetAdhoc.
                Quantities[qtyId].AdhocAttributes[adhoc.Name] = adhoc;
                adhoc.Quantity = Quantities[qtyId];

                AdhocAttributes[adhoc.ID] = adhoc;
            }

            private string GetString(string attName, OleDbDataReader result) {
                // Uppercasing follows the Context's Uppercase flag.
                return QuantityReports.useUppercase(result[attName].ToString(), Uppercase);
            }

            private int GetInt(string attName, OleDbDataReader result) {
                // ParseInt yields 0 for an unparsable value, since TryParse sets its out value to
                // 0 on failure.
                return ParseInt(result[attName].ToString());
            }

            private int ParseInt(string input) {
                int val = -1;
                int.TryParse(input, out val);
                return val;
            }

            /**
             * Helper method for iterating query results
             */
            internal delegate void FuncV<T1>(T1 arg1);
            internal delegate void FuncV<T1, T2>(T1 arg1, T2 arg2);
            /// <summary>
            /// Opens a fresh connection for each query and passes each row, with the open
            /// connection, to forEach so it can run further queries; the connection is closed in
            /// finally even when forEach throws.
            /// </summary>
            internal void IterateResults(string accessPath, string query, FuncV<OleDbDataReader, OleDbConnection> forEach) {
                string accessConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + accessPath;
                OleDbConnection con = new OleDbConnection(accessConnectionString);
                con.Open();
                try {
                    OleDbDataReader results = QuantityReports.Query(query, con);
                    if(results != null) {

                        while(results.Read()) {
                            forEach(results, con);
                        }
                        results.Close();
                    }
                } finally {
                    con.Close();
                }
            }
        }

        /// <summary>
        /// A boundary row from the database; Number gives page order in the sheet-totals report,
        /// and Quantities collects the quantities linked to it.
        /// </summary>
        private class Boundary {
            public string Name = "";
            public int ID = 0;
            public int Type = 0;
            public int Number = 0;
            public List<Quantity> Quantities = new List<Quantity>();
        }

        private class PayItem {
            /// <summary>
            /// The counter is shared by every PayItem created in the process and never reset, so
            /// IDs keep rising across reports.
            /// </summary>
            private static int curID = 0;
            public List<Quantity> Quantities = new List<Quantity>();
            public string Name = "";
            public string Description = "";
            public string Unit = "";
            public string QuantityTotal = "";
            public int ID = 0;

            public PayItem(){
                ID = curID;
                curID += 1;
            }
        }

        /// <summary>
        /// StationMin and StationMax hold display text from GetStationFormat, while the numeric
        /// values and regions are kept for sorting. QuantityValue is net text that the reports
        /// overwrite with rounded values.
        /// </summary>
        private class Quantity {
            public int ID = -1;
            public string StationMin = "";
            public string StationTo = "";
            public string StationMax = "";
            public string Side = "";
            public string ElementID = "";
            public string QuantityValue = "";
            public string QuantityGross = "";
            public string QuantityDeduction = "";

            public double StationMinValue = 0.0;
            public double StationMaxValue = 0.0;
            public int StationMinRegion = 1;
            public int StationMaxRegion = 1;

            public Boundary Boundary = null;

            public List<Adhoc> AdhocAttributesFiltered = new List<Adhoc>();
            /// <summary>
            /// AdhocAttributes holds every attribute by name, for filtering and sorting;
            /// AdhocAttributesFiltered holds only those mapped to a column, for writing.
            /// </summary>
            public Dictionary<string, Adhoc> AdhocAttributes = new Dictionary<string, Adhoc>();

            public PayItem PayItem = null;
        }

        /// <summary>
        /// Column stays -1 unless SetAdhoc maps the attribute to a settings column.
        /// </summary>
        private class Adhoc {
            public int ID = -1;
            public Quantity Quantity = null;
            public int Column = -1;
            public string Name = "";
            public string Value = "";
            public bool IsNumber = false;
        }

        private class UnitFilter {
            /// <summary>
            /// Null when the settings lack QuantityAreaUnits, which turns filtering off.
            /// </summary>
            private string[] filter = null;

            internal UnitFilter() {
                XmlNode filterNode = Application.Settings.Peltelin.Doc.SelectSingleNode("/LinkedDataManager/QuantityAreaUnits");
                if(filterNode == null) return;

                string filterValue = XmlHelper.GetAttributeValue(filterNode, "value");
                // Units are split on commas, trimmed and uppercased, matching how FilterElementID
                // normalizes the unit.
                this.filter = BBRegEx.Matches(filterValue, "[^,]*", s => s.Trim().ToUpper());
            }

            /// <summary>
            /// Keeps the element ID only for listed units: with a list of SY and SF, unit sy keeps
            /// it and LF returns an empty string.
            /// </summary>
            internal string FilterElementID(string unit, string elementID) {
                if(filter == null) return elementID;
                unit = unit.Trim().ToUpper();

                foreach(string s in filter) {
                    if(s == unit) return elementID;
                }
                return "";
            }
        }

        /// <summary>
        /// One sheet of the sheet-totals report: its worksheet index and the boundaries shown in
        /// its tabulation columns.
        /// </summary>
        private class SheetTotalPage {
            public int Index = 0;
            public List<Boundary> Boundaries = new List<Boundary>();
        }

        private static List<PayItem> SortPayitems(List<PayItem> payItems, XmlDocument xmlSettings) {
            // Returns a new list ordered by pay item name and sorts each pay item's Quantities in
            // place. The optional AdhocSort node names an attribute compared first; ties fall back
            // to start region, start station, end region and then end station.
            XmlNode adhocNode = xmlSettings.SelectSingleNode("//AdhocSort");
            string adhocSortName = "";
            if(adhocNode != null)
                adhocSortName = adhocNode.InnerText;

            // Sort by PayItem name
            payItems = payItems.OrderBy(f => f.Name).ToList();

            // Sort the Quantities by Adhoc (if names are set), then by station
            foreach(PayItem payItem in payItems) {
                // List.Sort is not stable, so quantities equal on every key may come out in any
                // order.
                payItem.Quantities.Sort(
                    delegate (Quantity x, Quantity y) {
                        // Compare Adhoc
                        if(adhocSortName != null && adhocSortName != "") {
                            int compareAdhoc = CompareAdhoc(x, y, adhocSortName);
                            if(compareAdhoc != 0) return compareAdhoc;
                        }

                        // Compare stations
                        int c = x.StationMinRegion.CompareTo(y.StationMinRegion);
                        if(c != 0) return c;
                        c = x.StationMinValue.CompareTo(y.StationMinValue);
                        if(c != 0) return c;
                        c = x.StationMaxRegion.CompareTo(y.StationMaxRegion);
                        if(c != 0) return c;
                        c = x.StationMaxValue.CompareTo(y.StationMaxValue);
                        if(c != 0) return c;
                        return 0;
                    }
                );
            }

            return payItems;
        }

        private static int CompareAdhoc(Quantity x, Quantity y, string adhocName) {
            // Orders two quantities by the named adhoc attribute, and a quantity without it sorts
            // after one that has it. When x's attribute is numeric, both values compare as numbers
            // with unparsable values last, so 9 comes before 10. Otherwise string.CompareTo
            // compares them as text, which puts 10 before 9.
            Adhoc adHocX = null;
            Adhoc adHocY = null;
            bool foundX = x.AdhocAttributes.TryGetValue(adhocName, out adHocX);
            bool foundY = y.AdhocAttributes.TryGetValue(adhocName, out adHocY);

            // Nulls count as larger
            if(adHocX == null && adHocY == null)
                return 0;
            if(adHocX == null)
                return 1;
            if(adHocY == null)
                return -1;

            if(adHocX.IsNumber) {
                double valx = 0.0;
                bool parsedx = double.TryParse(adHocX.Value, out valx);
                double valy = 0.0;
                bool parsedy = double.TryParse(adHocY.Value, out valy);

                if(!parsedx && !parsedy)
                    return 0;
                if(!parsedx)
                    return 1;
                if(!parsedy)
                    return -1;
                return valx.CompareTo(valy);
            }
            if(adHocX.Value == null && adHocY.Value == null)
                return 0;
            if(adHocX.Value == null)
                return 1;
            if(adHocY.Value == null)
                return -1;
            
            return adHocX.Value.CompareTo(adHocY.Value);
        }
    }
}
