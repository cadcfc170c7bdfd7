// Stand-in for the civil engine's Bentley.RalmeNo.SDK.Edit.EditItemFactory: GetObjectSpace gives the engine's object
// space behind an editable connection. The object space is the engine's (the object-space part, 017, is not yet built);
// here it is the connection's model, the only store of the host's design files.
namespace Bentley.RalmeNo.SDK.Edit
{
    public static class EditItemFactory
    {
        public static object GetObjectSpace(ConsensusConnectionEdit connection)
        {
            return connection.DgnModelRef;
        }
    }
}
