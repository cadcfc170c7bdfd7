using System;
using System.Collections.Generic;
using GeotechDataManager;
using PELTELIN.CADD.Common.Xml;

class Program
{
    // GeotechDataManagerExample <workbook.xlsx>: the workbook's errors, or a line for each borehole sheet it reads.
    static void Main(string[] args)
    {
        var errors = new List<string>();
        if (!SPTImporter.IsValidSpreadSheet(args[0], errors)) { errors.ForEach(Console.WriteLine); return; }
        foreach (BoreHole hole in SPTImporter.GetBoreHoleData(args[0]).BoreHoles)
            Console.WriteLine($"{hole.BoreholeId} ({hole.Type}) at {hole.Station}: elevation {hole.Location.Elevation}, " +
                $"{hole.BlowCounts.Count} blow counts, {hole.Strata.Count} strata, {hole.LabTests.Count} lab tests");
    }
}
