// Stand-in for Autodesk.AutoCAD.EditorInput.JigPromptPointOptions: the point a jig asks for.
namespace Autodesk.AutoCAD.EditorInput
{
    public class JigPromptPointOptions : PromptOptions
    {
        public JigPromptPointOptions() : base("") { }
        public JigPromptPointOptions(string message) : base(message) { }
        public UserInputControls UserInputControls { get; set; }
        public Autodesk.AutoCAD.Geometry.Point3d BasePoint { get; set; }
        public bool UseBasePoint { get; set; }
    }
}
