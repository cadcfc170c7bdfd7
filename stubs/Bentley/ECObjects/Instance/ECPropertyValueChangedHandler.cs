// Stand-in for the host's handler of a changed EC value (Bentley.ECObjects.Instance.ECPropertyValueChangedHandler), the
// type of IECInstance.ECPropertyValueChanged.
namespace Bentley.ECObjects.Instance
{
    public delegate void ECPropertyValueChangedHandler(object sender, ECPropertyValueChangedEventArgs args);
}
