using System;

namespace Bentley.RalmeNo.Objects
{
    /// <summary>
    /// Handles a change of the object space a view works on (025's grid editor reloads on it).
    /// </summary>
    public delegate void ObjectSpaceChangedHandler(object source, EventArgs e);
}
