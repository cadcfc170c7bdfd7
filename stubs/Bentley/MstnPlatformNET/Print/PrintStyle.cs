// Stand-in for a named print style.
namespace Bentley.MstnPlatformNET.Print
{
    public class PrintStyle : IPrintStyle
    {
        public PrintStyle(string name)
        {
            Name = name;
        }

        public string Name { get; }
    }
}
