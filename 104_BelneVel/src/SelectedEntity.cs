using Autodesk.AutoCAD.DatabaseServices;

namespace BelneVel
{
    /// <summary>
    /// Holds one selected drawing object together with the text shown for it and a flag saying it
    /// is being taken out of the selection.
    /// </summary>
    public class SelectedEntity
    {
        // ANNOTATION (ANN) VARIABLE(S)

        // Message to display in message window
        public string Message { get; set; }

        // OBJECT (OBJ) VARIABLE(S)

        public DBObject SelectedObject { get; set; }

        // PROPERTIES (PROP) VARIABLE(S)

        // Selected object is being removed
        public bool Remove { get; set; }
    }
}
