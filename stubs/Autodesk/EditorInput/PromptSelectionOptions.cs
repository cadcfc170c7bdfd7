// Stand-in for Autodesk.AutoCAD.EditorInput.PromptSelectionOptions: options of a selection prompt (entities are
// typed by handle, several on a line, "ALL" for every entity of the current space; an empty line ends).
namespace Autodesk.AutoCAD.EditorInput
{
    public sealed class PromptSelectionOptions
    {
        public string MessageForAdding { get; set; } = "Select objects: ";
        public string MessageForRemoval { get; set; } = "Remove objects: ";
        public bool SingleOnly { get; set; }
        public bool SinglePickInSpace { get; set; }
        public bool AllowDuplicates { get; set; }
        public bool AllowSubSelections { get; set; }
        public bool RejectObjectsFromNonCurrentSpace { get; set; }
        public bool RejectObjectsOnLockedLayers { get; set; }
        public bool RejectPaperspaceViewport { get; set; }
        public KeywordCollection Keywords { get; } = new KeywordCollection();
    }
}
