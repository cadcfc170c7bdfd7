// Stand-in for the host's COM transient element container (Bentley.Interop.MicroStationDGN.TransientElementContainer):
// the element is shown (printed) while the container is live; Reset takes it off.
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed class TransientElementContainerObject : TransientElementContainer
    {
        internal TransientElementContainerObject(_Element element)
        {
            Element = element;
            Range3d range = element.Range;
            HostRuntime.Print(string.Format(System.Globalization.CultureInfo.InvariantCulture, "Transient shown: {0:0.####},{1:0.####} to {2:0.####},{3:0.####}",
                range.Low.X, range.Low.Y, range.High.X, range.High.Y));
        }

        internal _Element Element { get; private set; }

        public void Reset()
        {
            if (Element != null)
                HostRuntime.Print("Transient cleared");
            Element = null;
        }
    }
}
