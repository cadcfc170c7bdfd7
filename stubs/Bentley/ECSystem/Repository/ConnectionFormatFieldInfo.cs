// Stand-in for the host's description of one connection field (Bentley.ECSystem.Repository.ConnectionFormatFieldInfo):
// its id, label, whether it is a credential, and its offered values with their display strings.
namespace Bentley.ECSystem.Repository
{
    public class ConnectionFormatFieldInfo
    {
        public string ID { get; set; }
        public string DisplayName { get; set; }
        public bool IsCredential { get; set; }
        public bool AllowCustomValue { get; set; }
        public string[] DisplayValues { get; set; }
        public string[] Values { get; set; }
    }
}
