// Stand-in for the host's print definition interface (Bentley.MstnPlatformNET.Print.IPrintDefinition): one entry of a
// print set, printing a model of a source file.
namespace Bentley.MstnPlatformNET.Print
{
    public interface IPrintDefinition
    {
        string Name { get; }
        FileSpec SourceFspec { get; }
    }
}
