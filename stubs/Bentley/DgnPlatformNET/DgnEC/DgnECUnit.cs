// Stand-in for the host's unit of an EC property (Bentley.DgnPlatformNET.DgnEC.DgnECUnit; 216_Signals gives its length
// properties the unit "FOOT"): the unit's name.
namespace Bentley.DgnPlatformNET.DgnEC
{
    public class DgnECUnit
    {
        public DgnECUnit(string name)
        {
            Name = name;
        }

        public string Name { get; }
    }
}
