// Stand-in for the host's accessor of a schema's or class's earlier names (Bentley.ECObjects.Schema.PreviousNameCollectionAccessor).
using Bentley.Collections;

namespace Bentley.ECObjects.Schema
{
    public class PreviousNameCollectionAccessor : NamedValueAccessor<PreviousNameCollectionAccessor, PreviousNameCollection>
    {
    }
}
