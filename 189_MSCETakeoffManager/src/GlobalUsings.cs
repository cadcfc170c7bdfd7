// The report definition is 068's (read through its SummaryReportDefinitionsXmlData); the summary-table row is the
// reports core library's (069), as 068 takes it.
global using SummaryReportDefinition = PELTELIN.CADD.Reports.Xml.Data.SummaryReportDefinition;
global using SummaryTableData = PELTELIN.CADD.Reports.Core.Report_Data_Classes.SummaryTableData;
// Unit conversion and station helpers of the civil SDK facade (010).
global using GeometryHelper = Bentley.RalmeNo.GeometryModel.SDK.GeometryHelper;
