// Stand-in for the host's text query options (Bentley.DgnPlatformNET.TextQueryOptions), which 216_Signals passes when it
// lists a text node's parts; the stand-in's parts are the node's lines, whatever the options.
namespace Bentley.DgnPlatformNET
{
    public class TextQueryOptions
    {
    }
}
