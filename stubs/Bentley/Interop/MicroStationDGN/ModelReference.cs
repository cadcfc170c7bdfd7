// Stand-in for the host's COM model object (Bentley.Interop.MicroStationDGN.ModelReference), a view of one model of the
// stand-in's DesignData: its name and description.
using Bentley.Host;

namespace Bentley.Interop.MicroStationDGN
{
    public class ModelReference : global::MicroStationDGN.ModelReference
    {
        internal ModelReference(ModelData data)
        {
            Data = data;
        }

        internal ModelData Data { get; }

        public string Name
        {
            get { return Data.Name; }
        }

        public string Description
        {
            get { return Data.Description; }
        }
    }
}
