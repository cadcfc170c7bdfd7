// The takeoff engine linked in from 209 (namespace QuantityTakeoffManagerCore) uses the data classes and loaders
// that stand here; the view-frame environment (PELTELINAutoCADEnvironment) is 067's.
global using GalviVio.Data_Classes;
global using GalviVio.Data_Loaders;
global using PELTELIN.CADD.Civil3D.Core;
// The report row and definition types are the reports core library's (069), as 068 takes them.
global using SummaryTableData = PELTELIN.CADD.Reports.Core.Report_Data_Classes.SummaryTableData;
global using QuantityTakeoffReportData = PELTELIN.CADD.Reports.Core.Report_Data_Classes.QuantityTakeoffReportData;
global using TabulationOfQuantitiesDefinitionData = PELTELIN.CADD.Reports.Core.Report_Data_Classes.TabulationOfQuantitiesDefinitionData;
global using ColumnData = PELTELIN.CADD.Reports.Core.Report_Data_Classes.ColumnData;
