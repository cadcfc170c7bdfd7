using System;

namespace Bentley.RalmeNo.CadSystem
    {
    /// <summary>
    /// Prototype of event handler for the design file exit event.
    /// </summary>
    public delegate void ExitDesignFileEventHandler (object sender, EventArgs args);
    }
