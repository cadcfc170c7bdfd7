// Stand-in for Autodesk.Civil.DatabaseServices.Corridor: a named corridor whose baselines hold regions (start and
// end stations). The stand-in keeps the regions as text in Regions (saved with the drawing, rolled back with a
// transaction): baselines separated by ';', their regions by ',', each region "start:end", e.g. "0:500,500:900;0:300".
// Changing a region marks the corridor out of date (it is rebuilt by the corridor engine, which the stand-in has not).
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace Autodesk.Civil.DatabaseServices
{
    public class Corridor : Entity
    {
        private string name = "";
        private string regions = "";
        private bool isOutOfDate;

        public string Name { get => name; set { RecordChange(); name = value ?? ""; } }
        public string Regions { get => regions; set { RecordChange(); regions = value ?? ""; } }
        public bool IsOutOfDate { get => isOutOfDate; set { RecordChange(); isOutOfDate = value; } }

        [AutodeskHost.HostTransient] public BaselineCollection Baselines => new BaselineCollection(this);

        internal List<List<double[]>> ReadRegions() =>
            regions.Split(';').Where(b => b.Trim().Length > 0)
                .Select(b => b.Split(',').Where(r => r.Trim().Length > 0)
                    .Select(r => r.Split(':').Select(v => double.Parse(v, CultureInfo.InvariantCulture)).ToArray()).ToList())
                .ToList();

        internal void SetRegionStation(int baseline, int region, int end, double station)
        {
            var all = ReadRegions();
            all[baseline][region][end] = station;
            Regions = string.Join(";", all.Select(b => string.Join(",", b.Select(r =>
                r[0].ToString("R", CultureInfo.InvariantCulture) + ":" + r[1].ToString("R", CultureInfo.InvariantCulture)))));
            IsOutOfDate = true;
        }
    }
}
