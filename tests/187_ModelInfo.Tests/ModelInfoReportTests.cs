/*
 * Tests ModelInfo.WriteModelInfoReport with ClosedXML. One test writes two models to a temporary
 * workbook and reads cells back from the sheet "Coordinates". The other checks that a save failure
 * returns error text instead of "success".
 */
using System;
using System.Collections.Generic;
using System.IO;
using ClosedXML.Excel;
using Xunit;

namespace ModelInfo.Tests
{
    /// <summary>WriteModelInfoReport: one row a model on the sheet "Coordinates", or the error text.</summary>
    public class ModelInfoReportTests
    {
        [Fact]
        public void WriteModelInfoReport_WritesOneRowAModel()
        {
            // The GUID name keeps the workbook unique, and the finally block removes it.
            string file = Path.Combine(Path.GetTempPath(), "modelinfo-" + Guid.NewGuid().ToString("N") + ".xlsx");
            List<ModelInfo> list = new List<ModelInfo>
            {
                new ModelInfo { Filepath = "/p", Filename = "a.dgn", Modelname = "Default", Modeltype = "Design", CoordinateSystem = "FL83-EF" },
                new ModelInfo { Filepath = "/p", Filename = "b.dgn", Modelname = "Sheet", Modeltype = "Sheet", IsReadonly = true }
            };
            try
            {
                Assert.Equal("success", ModelInfo.WriteModelInfoReport(list, file));
                using (XLWorkbook wb = new XLWorkbook(file))
                {
                    IXLWorksheet ws = wb.Worksheet("Coordinates");
                    // Row 1 holds the headers and each model follows in its own row: column 3 is
                    // the model name, 4 the model type and 5 the coordinate system.
                    Assert.Equal("Modelname", ws.Cell(1, 3).GetString());
                    Assert.Equal("Default", ws.Cell(2, 3).GetString());
                    Assert.Equal("FL83-EF", ws.Cell(2, 5).GetString());
                    Assert.Equal("Sheet", ws.Cell(3, 4).GetString());
                    // An empty row 4 shows that exactly two data rows were written for the two
                    // models.
                    Assert.True(ws.Cell(4, 1).IsEmpty());
                }
            }
            finally { File.Delete(file); }
        }

        [Fact]
        public void WriteModelInfoReport_ReturnsTheErrorTextWhenTheFileCannotBeWritten()
        {
            // The folder named in the path is a plain file, so the workbook cannot be saved.
            string notADir = Path.GetTempFileName();
            try
            {
                // The target path runs through a file, so saving fails and the method must return
                // a non-empty message.
                string result = ModelInfo.WriteModelInfoReport(new List<ModelInfo> { new ModelInfo { Modelname = "M" } }, Path.Combine(notADir, "r.xlsx"));
                Assert.NotEqual("success", result);
                Assert.False(string.IsNullOrEmpty(result));
            }
            finally { File.Delete(notADir); }
        }
    }
}
