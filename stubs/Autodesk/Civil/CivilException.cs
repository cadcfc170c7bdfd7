// Stand-in for Autodesk.Civil.CivilException: an error the civil API throws.
namespace Autodesk.Civil
{
    public class CivilException : System.Exception
    {
        public CivilException() { }
        public CivilException(string message) : base(message) { }
    }
}
