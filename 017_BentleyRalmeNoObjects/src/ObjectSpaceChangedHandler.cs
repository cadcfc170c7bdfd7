using System;

namespace Bentley.RalmeNo.Objects
{
    /// <summary>
    /// Handles a change of the object space a view works on (the UI controls' grid editor reloads on it).
    /// </summary>
    public delegate void ObjectSpaceChangedHandler(object source, EventArgs e);
}
