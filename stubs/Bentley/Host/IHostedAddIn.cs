// Stand-in host's side of an add-in: what the host calls on an add-in it created (both add-in API generations).
namespace Bentley.Host
{
    internal interface IHostedAddIn
    {
        int Start(string[] commandLine);
        void Unload();
    }
}
