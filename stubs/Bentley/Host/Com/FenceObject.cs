// Stand-in for the host's COM fence (Bentley.Interop.MicroStationDGN.Fence): CreateElement makes an element (not in a
// model) of the fence defined through FenceManager: a shape of its vertices, or the ellipse it was defined by.
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed partial class FenceObject : Fence
    {
        public Element CreateElement()
        {
            if (ActiveSettings.Fence == null)
                throw new System.InvalidOperationException("No fence defined");
            ElementData element = new ElementData { Type = ActiveSettings.Fence.Type, Level = ActiveSettings.Fence.Level };
            element.Points.AddRange(ActiveSettings.Fence.Points);
            foreach (var value in ActiveSettings.Fence.Values)
                element.Values[value.Key] = value.Value;
            return (Element)ElementObject.From(element);
        }
    }
}
