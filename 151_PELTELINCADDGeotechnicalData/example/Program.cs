/*
 * Checks the workbook named on the command line and prints its validation errors if it fails.
 * Otherwise it prints one summary line for each boring it reads, with the boring's elevation, plot
 * flag and its counts of blow counts, strata and lab tests.
 */
using System;
using System.Collections.Generic;
using PELTELIN.CADD.GeotechnicalData;

class Program
{
    // GeotechnicalDataExample <workbook.xlsx>: the workbook's errors, or a line for each boring sheet it reads.
    static void Main(string[] args)
    {
        var errors = new List<string>();
        // The errors list is filled by the check and printed only when the check returns false.
        if (!BoreHoles.IsValidSpreadSheet(args[0], errors)) { errors.ForEach(Console.WriteLine); return; }
        foreach (BoreHoleData hole in BoreHoles.GetBoreHoleData(args[0]).boreHoleDataList)
            Console.WriteLine($"{hole.headerFooterData.BoringNumber}: elevation {hole.headerFooterData.Elevation}, plot {hole.PlotBoring}, " +
                $"{hole.blowCountDataList.Count} blow counts, {hole.stratumDataList.Count} strata, {hole.labTestingDataList.Count} lab tests");
    }
}
