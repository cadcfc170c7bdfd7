// Stand-in for the host's COM reference attachment (Bentley.Interop.MicroStationDGN.Attachment): a design file
// attached to a model under a logical name, with its own levels' display.
namespace Bentley.Interop.MicroStationDGN
{
    public interface Attachment
    {
        string LogicalName { get; }
        string Description { get; }
        DesignFile DesignFile { get; }
        Levels Levels { get; }
        bool ElementsVisible { get; set; }
        bool DisplayFlag { get; set; }
    }
}
