// Stand-in for the host's connection information (Bentley.ECSystem.Repository.ConnectionInfo): the field values that go
// with a repository location.
namespace Bentley.ECSystem.Repository
{
    public class ConnectionInfo
    {
        public ConnectionFieldInfo[] Fields { get; set; }

        /// <summary>The field of that id; null when there is none.</summary>
        public ConnectionFieldInfo GetField(string id)
        {
            if (Fields == null)
                return null;
            foreach (ConnectionFieldInfo field in Fields)
            {
                if (field != null && field.ID == id)
                    return field;
            }
            return null;
        }
    }
}
