// Stand-in, until 026_BentleyCivilRoadwayDesigner's RDManager has GetXSCutPoints, for that dispatch (it forwards to a
// registered implementation), with the two calls the SDK facade's Corridor makes. No implementation is registered here,
// so nothing is found. Internal (seen by the SDK facade only), so it never clashes with 026's; when 026 has the call,
// 010 references 026 and this file goes.
using System.Collections.Generic;

namespace Bentley.Civil.RoadwayDesigner
{
    internal sealed class RDManager
    {
        private static RDManager s_rdManager;

        private RDManager()
        {
        }

        public static RDManager Instance
        {
            get
            {
                if (null == s_rdManager)
                    s_rdManager = new RDManager();
                return s_rdManager;
            }
        }

        public object GetXSCutPoints(Bentley.RalmeNo.Objects.ObjectKey key, double distAlong, double leftWidth, double rightWidth, double leftOffset, int whichFeatures, IEnumerable<string> namedSecondaryAlignments)
        {
            return null;
        }

        public bool GetActiveStation(int index, string entityID, ref double station)
        {
            return false;
        }
    }
}
