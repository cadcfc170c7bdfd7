// Stand-in for the host's COM automation interface under the interop's older namespace (MicroStationDGN._Application):
// what an automation client (052_CreateProject) asks of the application; Bentley.Interop.MicroStationDGN.Application
// implements it.
namespace MicroStationDGN
{
    public interface _Application
    {
        bool Visible { get; set; }
        DesignFile OpenDesignFile(string DesignFileName, bool ReadOnly, MsdV7Action V7Action);
        PropertyHandler CreatePropertyHandler(object Object);
        void Quit();
    }
}
