// Stand-in for the host's model index entry (Bentley.DgnPlatformNET.ModelIndex): a model's id and name in its file.
namespace Bentley.DgnPlatformNET
{
    public class ModelIndex
    {
        internal ModelIndex(ModelId id, string name)
        {
            Id = id;
            Name = name;
        }

        public ModelId Id { get; }
        public string Name { get; }
    }
}
