// Stand-in for the host's named scale (Bentley.DgnPlatformNET.ScaleDefinition): its name and its prescale (the factor
// annotation is enlarged by).
namespace Bentley.DgnPlatformNET
{
    public class ScaleDefinition
    {
        internal ScaleDefinition(string name, double prescale)
        {
            Name = name;
            Prescale = prescale;
        }

        public string Name { get; }
        public double Prescale { get; }
    }
}
