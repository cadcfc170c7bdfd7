/*
 * Base for types that expose an ObjectKey for an object handler; IDisplayPath and
 * IViewLocatedObjectKeyHolder extend it.
 */
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.CadSystem
{
    public interface IObjectKeyHolder
    {
        ObjectKey KeyForObjectHandler { get; }
    }
}
