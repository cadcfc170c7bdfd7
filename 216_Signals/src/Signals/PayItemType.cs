/*
 * Numbers the pay item types from 0 to 23, with Invalid set to -1, outside that range.
 */
namespace Signals
{
    public enum PayItemType
    {
        Invalid = -1,
        AluminumSignalPoles = 0,
        Cable = 1,
        CCTVPoles = 2,
        Conduit = 3,
        ControllersAndCabinets = 4,
        ElectricalServiceWires = 5,
        FiberglassInsulators = 6,
        InductiveLoopDetectors = 7,
        LightPoleConduit = 8,
        LoopAssemblies = 9,
        MastArms = 10,
        MessengerWire = 11,
        MidblockCrosswalkAssemblies = 12,
        MountingAssemblies = 13,
        PedestrianDetector = 14,
        PedestrianSignals = 15,
        PrestressedConcretePoles = 16,
        PullAndJunctionBoxes = 17,
        SignalHeadAuxiliaries = 18,
        SignalPreEmption = 19,
        SpanWireAssemblies = 20,
        StrainPoles = 21,
        TrafficSignals = 22,
        VehicleDetectionSystem = 23,
        /// <summary>
        /// Last shares the value 23 with VehicleDetectionSystem, so a loop from 0 through Last
        /// covers every real type. Because the value is shared, converting 23 to a name may give
        /// either of the two names.
        /// </summary>
        Last = 23,
    }
}
