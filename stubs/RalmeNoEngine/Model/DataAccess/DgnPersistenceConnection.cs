// Stand-in for the civil engine's persistence connection to a design file (Bentley.RalmeNo.Model.DataAccess, declared in
// no part): it gives the EC object key of an element. No element of the host's design files has an EC object here, so
// none is found (null).
namespace Bentley.RalmeNo.Model.DataAccess
{
    public sealed class DgnPersistenceConnection
    {
        internal DgnPersistenceConnection()
        {
        }

        public Bentley.RalmeNo.Objects.ObjectKey GetECObjectKey(Bentley.DgnPlatformNET.Elements.Element element)
        {
            return null;
        }
    }
}
