namespace Bentley.RalmeNo.CadSystem
    {
    /// <summary>
    /// Prototype of DoEditAction event handlers.
    /// </summary>
    public delegate void DoEditActionHandler ();
    }
