// Stand-in for the host's COM model-activate event sink (Bentley.Interop.MicroStationDGN.IModelActivateEvents): an
// object registered with Application.AddModelActivateEventsHandler hears before and after a model is made active.
namespace Bentley.Interop.MicroStationDGN
{
    public interface IModelActivateEvents
    {
        void BeforeActivate(ModelReference TheModel);
        void AfterActivate(ModelReference TheModel);
    }
}
