// Stand-in for the host's element copy context (Bentley.DgnPlatformNET.ElementCopyContext): copies elements (of any
// model) for a destination model; written there at once when WriteElements is set, else on the copy's AddToModel.
using Bentley.DgnPlatformNET.Elements;
using Bentley.Host;

namespace Bentley.DgnPlatformNET
{
    public partial class ElementCopyContext : System.IDisposable
    {
        private readonly ModelData destination;

        public ElementCopyContext(DgnModelRef destination)
        {
            this.destination = destination.RefData;
        }

        public bool WriteElements { get; set; } = true;

        public bool PreserveElementIds { get; set; }

        public Element DoCopy(Element element)
        {
            ElementData source = element.Data;
            ElementData copy = new ElementData { Type = source.Type, Level = source.Level };
            copy.Points.AddRange(source.Points);
            foreach (var value in source.Values)
                copy.Values[value.Key] = value.Value;
            if (PreserveElementIds)
                copy.Id = source.Id;
            Element result = Element.FromData(copy);
            result.TargetModel = destination;
            if (WriteElements)
                result.AddToModel();
            return result;
        }

        public void Dispose()
        {
        }
    }
}
