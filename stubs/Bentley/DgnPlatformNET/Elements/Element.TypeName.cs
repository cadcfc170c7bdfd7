// Stand-in for the host's element members TypeName, IsInvisible and Dispose (Bentley.DgnPlatformNET.Elements.Element),
// for 194_ORDGeotechnicalTools: the element's kind by name ("Shape", "Cone", "Cell", ...), its "invisible" value, and
// the release of the element object (nothing native to free here).
namespace Bentley.DgnPlatformNET.Elements
{
    public partial class Element : System.IDisposable
    {
        public string TypeName
        {
            get { return Data.Type; }
        }

        public bool IsInvisible
        {
            get { return Data.Values.ContainsKey("invisible"); }
        }

        public void Dispose()
        {
        }
    }
}
