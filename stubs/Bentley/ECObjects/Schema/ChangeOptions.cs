// Stand-in for the host's options of a schema change (Bentley.ECObjects.Schema.ChangeOptions).
namespace Bentley.ECObjects.Schema
{
    [System.Flags]
    public enum ChangeOptions
    {
        None = 0,
        /// <summary>Tell the class's users of the change.</summary>
        Notify = 1,
    }
}
