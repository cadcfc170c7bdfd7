// Stand-in for the host's print set publishing parameters (Bentley.MstnPlatformNET.Print.PublishingParams).
namespace Bentley.MstnPlatformNET.Print
{
    public class PublishingParams
    {
        public FileSpec OutputFspec { get; set; }
    }
}
