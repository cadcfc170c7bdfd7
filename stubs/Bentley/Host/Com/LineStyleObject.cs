// Stand-in for the host's COM line style object: a style by name.
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed class LineStyleObject : LineStyle
    {
        internal LineStyleObject(string name)
        {
            Name = name;
        }

        public string Name { get; }
    }
}
