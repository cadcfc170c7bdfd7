/*
 * An object key holder that also reports a view rotation type; ISelectionPath builds on it.
 */
using Bentley.RalmeNo.Graphics;

namespace Bentley.RalmeNo.CadSystem
{
    public interface IViewLocatedObjectKeyHolder : IObjectKeyHolder
    {
        ViewRotationType ViewRotation { get; }
    }
}
