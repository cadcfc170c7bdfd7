// Stand-in for the host's COM description of a library cell (Bentley.Interop.MicroStationDGN.CellInformation): its name.
namespace Bentley.Interop.MicroStationDGN
{
    public class CellInformation
    {
        internal CellInformation(string name)
        {
            Name = name;
        }

        public string Name { get; }
    }
}
