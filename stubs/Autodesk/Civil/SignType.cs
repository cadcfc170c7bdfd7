// Stand-in for Autodesk.Civil.SignType: how the sign of ambient values shows.
namespace Autodesk.Civil
{
    public enum SignType
    {
        Negative = 0,
        Bracket = 1,
        Force = 2,
        Drop = 3,
    }
}
