// Stand-in for Autodesk.Civil.SuperelevationCrossSegmentType: the lane and shoulder segments whose
// superelevation cross slope an alignment gives at a station.
namespace Autodesk.Civil
{
    public enum SuperelevationCrossSegmentType
    {
        LeftOutShoulderCrossSlope = 100,
        LeftOutLaneCrossSlope,
        LeftInLaneCrossSlope,
        LeftInShoulderCrossSlope,
        RightInShoulderCrossSlope,
        RightInLaneCrossSlope,
        RightOutLaneCrossSlope,
        RightOutShoulderCrossSlope,
    }
}
