// Stand-in host key-in "update [all|view ...]": the stand-in has no views to redraw, so it reports that it was received.
namespace Bentley.Host.Keyins
{
    internal static class ViewKeyins
    {
        [HostKeyin("update")]
        private static void Update(string unparsed)
        {
            HostRuntime.Print("Views updated (update " + unparsed + ")");
        }
    }
}
