// Stand-in for the civil engine's sub-handler contract (declared by no part): for a domain class whose objects need
// another handler than the class's own, the handler of a given object (null: none). Compiled with this library because it
// names its ObjectHandler.
namespace Bentley.RalmeNo.Objects.Presentation
{
    public interface ISubObjectHandler
    {
        ObjectHandler GetSubHandlerForObject(object obj);
    }
}
