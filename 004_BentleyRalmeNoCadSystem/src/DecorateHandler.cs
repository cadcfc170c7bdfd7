using Bentley.RalmeNo.Graphics;

namespace Bentley.RalmeNo.CadSystem
    {
    /// <summary>
    /// Prototype of Decorate event handlers.
    /// </summary>
    public delegate void DecorateHandler (IViewport viewport);
    }
