/*
 * One row of summary table data. Nearly every value is kept as a string, and only QuantityP,
 * SecondaryQuantityP, SortValue and IsLumpSum are typed. Rows sort by pay item number first and
 * then, within the same number, by SortValue, so List.Sort groups a pay item's rows together in
 * SortValue order.
 */
namespace PELTELIN.CADD.Reports.Core.Report_Data_Classes;

public class SummaryTableData : IComparable<SummaryTableData>
{
    public string Section { get; set; } = "";
    public string PayItemNumber { get; set; } = "";
    public string Label { get; set; } = "";
    public string PayItemDescription { get; set; } = "";
    public string MaximumMaintainanceSize { get; set; } = "";
    public string StructureType { get; set; } = "";
    public string StructureUsage { get; set; } = "";
    public string UnitOfMeasure { get; set; } = "";
    public string WorkZoneSpeed { get; set; } = "";
    public string TestLevel { get; set; } = "";
    public string ExistingTempNew { get; set; } = "";
    public string NumberRequired { get; set; } = "";
    public string Duration { get; set; } = "";
    public string Frequency { get; set; } = "";
    public string Length { get; set; } = "";
    public string LengthRestriction { get; set; } = "";
    public string Width { get; set; } = "";
    public string BarrierWidth { get; set; } = "";
    public string HazardWidth { get; set; } = "";
    public string Thickness { get; set; } = "";
    public string Cycles { get; set; } = "";
    public string AcresPerCycle { get; set; } = "";
    public double QuantityP { get; set; } = 0.0;
    public string QuantityF { get; set; } = "";
    public string TotalQuantityP { get; set; } = "";
    public string TotalQuantityF { get; set; } = "";
    public string SecondaryQuantityUnit { get; set; } = "";
    public double SecondaryQuantityP { get; set; } = 0.0;
    public string SecondaryQuantityF { get; set; } = "";
    public string SecondaryQuantityTotal { get; set; } = "";
    public string ConstructionPhase { get; set; } = "";
    public string WallNumber { get; set; } = "";
    public string SiteNumber { get; set; } = "";
    public string AlignmentName { get; set; } = "";
    public string BeginStation { get; set; } = "";
    public string EndStation { get; set; } = "";
    public string LocationDescription { get; set; } = "";
    public string Offset { get; set; } = "";
    public string Side { get; set; } = "";
    public string ObjectId { get; set; } = "";
    public string ObjectHandle { get; set; } = "";
    public string DesignNotes { get; set; } = "";
    public string ConstructionRemarks { get; set; } = "";
    public string GroupId { get; set; } = "";
    public string Function { get; set; } = "";
    public double SortValue { get; set; } = 0.0;
    public bool IsLumpSum { get; set; } = false;

    /// <summary>
    /// Rows whose PayItemNumber strings are exactly equal fall back to SortValue. For example, two
    /// "0102-1" rows with SortValue 3.0 and 1.5 put the 1.5 row first. Otherwise string.CompareTo
    /// orders the numbers with current-culture rules, so "0102" precedes "0104" whatever their
    /// SortValue.
    /// </summary>
    public int CompareTo(SummaryTableData? other)
    {
        if (PayItemNumber == other.PayItemNumber) return SortValue.CompareTo(other.SortValue);
        return PayItemNumber.CompareTo(other.PayItemNumber);
    }
}
