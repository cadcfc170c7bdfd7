// Stand-in for the host's model id (Bentley.DgnPlatformNET.ModelId): the model's place in its file; -1 names none.
namespace Bentley.DgnPlatformNET
{
    public struct ModelId
    {
        public ModelId(int value)
        {
            Value = value;
        }

        public int Value { get; }
    }
}
