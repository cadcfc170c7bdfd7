// Stand-in for the host's renamable EC class contract (Bentley.ECObjects.Schema.IECSetName).
namespace Bentley.ECObjects.Schema
{
    public interface IECSetName
    {
        void SetName(string newName, string newDisplayLabel, ChangeOptions options);
    }
}
