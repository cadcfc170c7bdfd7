/*
 * Holds one raw quantity-report record as settable properties. Every text property starts as an
 * empty string, so it stays non-null until a caller assigns null.
 */
using System;
using System.Collections;

namespace MELTARAQuantityReportsConverter;

internal class MELTARARawQuantityReportData : IEnumerable
{
    public string BridgeNumber { get; set; } = "";
    public string Section { get; set; } = "";
    public string PayItemNumber { get; set; } = "";
    public string Location { get; set; } = "";
    public string Description { get; set; } = "";
    public string Units { get; set; } = "";
    public string SecondaryUnits { get; set; } = "";
    /// <summary>
    /// Both quantities are doubles that default to 0, so an unset quantity looks the same as a real
    /// zero.
    /// </summary>
    public double Quantity { get; set; }
    public double SecondaryQuantity { get; set; }
    public string DesignNotes { get; set; } = "";

    public IEnumerator GetEnumerator()
    {
        throw new NotImplementedException();
    }
}
