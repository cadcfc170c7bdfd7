// Stand-in for the host's direction formatter (Bentley.DgnPlatformNET.DirectionFormatter) of a model.
namespace Bentley.DgnPlatformNET
{
    public class DirectionFormatter
    {
        public DirectionFormatter(DgnModel model)
        {
        }
    }
}
