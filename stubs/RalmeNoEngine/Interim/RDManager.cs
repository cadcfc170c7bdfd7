// Stand-in, until 026_BentleyCivilRoadwayDesigner is built, for its Bentley.Civil.RoadwayDesigner.RDManager (the roadway
// designer dispatch that forwards to a registered implementation), with the two calls the SDK facade's Corridor makes.
// No implementation is registered here, so nothing is found. When 026 is in All.sln, 010 references it and this file
// goes.
using System.Collections.Generic;

namespace Bentley.Civil.RoadwayDesigner
{
    public sealed class RDManager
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
