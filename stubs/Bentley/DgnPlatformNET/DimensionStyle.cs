// Stand-in for the host's dimension style (Bentley.DgnPlatformNET.DimensionStyle): a named dimension style of a design
// file, kept in the file's properties as "DimensionStyle:<name>" (made with the host key-in "dimstyle create").
namespace Bentley.DgnPlatformNET
{
    public partial class DimensionStyle
    {
        internal DimensionStyle(string name)
        {
            Name = name;
        }

        public string Name { get; }
    }
}
