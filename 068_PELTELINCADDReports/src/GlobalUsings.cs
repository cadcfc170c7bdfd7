// The summary-table row type lives in the reports core library (069).
global using SummaryTableData = PELTELIN.CADD.Reports.Core.Report_Data_Classes.SummaryTableData;
// iTextSharp.LGPLv2.Core makes its own PdfFont public; the layout font here is iText's.
global using PdfFont = iText.Kernel.Font.PdfFont;
