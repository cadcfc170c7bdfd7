// Stand-in for the host's value of one connection field (Bentley.ECSystem.Repository.ConnectionFieldInfo).
namespace Bentley.ECSystem.Repository
{
    public class ConnectionFieldInfo
    {
        public string ID { get; set; }
        public string Value { get; set; }
    }
}
