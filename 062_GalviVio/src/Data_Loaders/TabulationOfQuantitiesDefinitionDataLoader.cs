/*
 * Reads a layout definition XML file into one TabulationOfQuantitiesDefinitionData. Each
 * ComputationSummaryBox element is copied in document order. Its description, spreadsheet type,
 * worksheet and tabulation-column values overwrite the same fields, so the last box wins, while
 * its column entries are appended to one list shared by all boxes. All values are kept as strings.
 * Any exception shows an error dialog naming the file, and the object is returned as far as it was
 * filled.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;
using PELTELIN.CADD.Reports;

namespace GalviVio.Data_Loaders
{
    internal class TabulationOfQuantitiesDefinitionDataLoader
    {
        internal static TabulationOfQuantitiesDefinitionData GetTabulationOfQuantitiesDefinitionData(string layoutDefinitionFileName)
        {
            TabulationOfQuantitiesDefinitionData tabulationOfQuantitiesDefinitionData = new TabulationOfQuantitiesDefinitionData();

            try
            {
                // XDocument.Load fails at once for a missing or malformed file, but the Select is
                // lazy, so a missing element or attribute throws only when the loop below reaches
                // that box.
                var tabulationOfQuantitiesDefinitionValues = XDocument.Load(layoutDefinitionFileName)
                                .Descendants("ComputationSummaryBox")
                                .Select(item => new
                                {
                                    description = item.Attribute("description").Value,
                                    spreadsheetType = item.Element("SpreadsheetType").Value,
                                    baseName = item.Element("Worksheets").Attribute("baseName").Value,
                                    startRow = item.Element("Worksheets").Attribute("startRow").Value,
                                    tabulationStart = item.Element("TabulationColumns").Attribute("start").Value,
                                    tabulationCount = item.Element("TabulationColumns").Attribute("count").Value,
                                    tabulationHeaderRow = item.Element("TabulationColumns").Attribute("headerRow").Value,
                                    columns = item.Element("Columns")
                                });

                foreach (var tabulationItem in tabulationOfQuantitiesDefinitionValues)
                {
                    // get Tabulation attribute values
                    tabulationOfQuantitiesDefinitionData.Description = tabulationItem.description;
                    tabulationOfQuantitiesDefinitionData.SpreadsheetType = tabulationItem.spreadsheetType;
                    tabulationOfQuantitiesDefinitionData.WorksheetBaseName = tabulationItem.baseName;
                    tabulationOfQuantitiesDefinitionData.WorksheetStartRow = tabulationItem.startRow;
                    tabulationOfQuantitiesDefinitionData.TabulationColumns.Start = tabulationItem.tabulationStart;
                    tabulationOfQuantitiesDefinitionData.TabulationColumns.Count = tabulationItem.tabulationCount;
                    tabulationOfQuantitiesDefinitionData.TabulationColumns.HeaderRow = tabulationItem.tabulationHeaderRow;

                    // get Column values
                    foreach (var columnItem in tabulationItem.columns.Elements())
                    {
                        // Every child element of Columns becomes a column, whatever its tag name,
                        // and each must carry name and source attributes.
                        ColumnData columnData = new ColumnData
                        {
                            Name = columnItem.Attribute("name").Value,
                            Source = columnItem.Attribute("source").Value
                        };

                        tabulationOfQuantitiesDefinitionData.Columns.Add(columnData);
                    }
                }
            }
            catch (Exception ex)
            {
                // The file name is included so the dialog shows which layout definition failed.
                MessageBox.Show("Unable to load Layout Definition XML File!\n\nMessage: " + ex.Message + "\n\nLayout Definition XML File Name: " +
                    layoutDefinitionFileName, "GetTabulationOfQuantitiesDefinitionData",
                    MessageBoxButtons.OK, MessageBoxIcon.Error);
            }

            return tabulationOfQuantitiesDefinitionData;
        }
    }
}
