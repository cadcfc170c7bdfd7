/*
 * Collects the named baseline and centerline alignments from every geometric model reachable
 * through a consensus connection on the active DGN model, and finds one of them by name.
 * GetAlignments builds a new connection and result list on each call. GetAlignmentByName calls it
 * and scans what it returns, so each lookup repeats the whole collection.
 */
using System.Collections.Generic;
using System.Linq;
using Bentley.RalmeNo.GeometryModel.SDK;
using Bentley.RalmeNo.SDK;
using Bentley.RalmeNo.GeometryModel.SDK.Edit;
using Bentley.MstnPlatformNET;

namespace PELTELIN.CADD.Bentley.Connect
{
    public class Alignments
    {
        public static List<Alignment> GetAlignments()
        {
            Dictionary<string, Alignment> _alignments = new Dictionary<string, Alignment>();
            List<Alignment> _results = new List<Alignment>();
            ConsensusConnection _connection = new ConsensusConnection(Session.Instance.GetActiveDgnModel());

            GeometricModel geometricModel = null;
            // When there are no geometric models yet and the active file is writable, one is
            // created first; on a read-only file nothing is created here.
            if (_connection.GetAllGeometricModels().Count() <= 0)
            {
                if (false == Session.Instance.GetActiveDgnFile().IsReadOnly)
                {
                    geometricModel = _connection.GetOrCreateGeometricModel();
                }
            }

            foreach (GeometricModel geomModel in _connection.GetAllGeometricModels())
            {
                foreach (Alignment alignment in geomModel.Alignments)
                {
                    // Alignments are keyed by name, so only the first matching alignment of each
                    // name is kept, and empty names are skipped. The name check runs before the
                    // feature filter, so a same-named alignment with another feature does not
                    // block a later baseline or centerline.
                    if ((false == _alignments.ContainsKey(alignment.Name)) && string.Empty != alignment.Name)
                    {
                        string featureName = alignment.FeatureName;
                        // ToLower makes this match case-insensitive, so "Alignment\Centerline"
                        // passes as well.
                        if ((featureName.ToLower() == "alignment\\baseline") || (featureName.ToLower() == "alignment\\centerline"))
                        {
                            _alignments.Add(alignment.Name, alignment);
                        }
                    }
                }
            }

            foreach (KeyValuePair<string, Alignment> alignmentPair in _alignments)
            {
                _results.Add(alignmentPair.Value);
            }

            return (_results);
        }

        public static Alignment GetAlignmentByName(string alignmentName)
        {
            foreach (Alignment alignment in GetAlignments())
            {
                // The name comparison is exact and case-sensitive; null is returned when no
                // alignment matches.
                if (alignment.Name == alignmentName)
                {
                    return alignment;
                }
            }
            return null;
        }
    }
}
