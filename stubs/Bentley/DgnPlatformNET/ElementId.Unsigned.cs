// Stand-in for the host's ElementId(ref ulong) (Bentley.DgnPlatformNET.ElementId), for 019's navigator: an id from an
// unsigned element number.
namespace Bentley.DgnPlatformNET
{
    public partial struct ElementId
    {
        public ElementId(ref ulong value)
        {
            this.value = (long)value;
        }
    }
}
