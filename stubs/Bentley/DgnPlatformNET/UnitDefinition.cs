// Stand-in for the host's definition of a unit (Bentley.DgnPlatformNET.UnitDefinition): its system and its size as the
// ratio Denominator/Numerator of meters (the stand-in's master units are meters).
namespace Bentley.DgnPlatformNET
{
    public class UnitDefinition
    {
        public UnitDefinition(int unitSystem, double numerator, double denominator, string label)
        {
            UnitSystem = unitSystem;
            Numerator = numerator;
            Denominator = denominator;
            Label = label;
        }

        /// <summary>0 undefined, 1 English, 2 metric, 3 US survey.</summary>
        public int UnitSystem { get; }
        public double Numerator { get; }
        public double Denominator { get; }
        public string Label { get; }
    }
}
