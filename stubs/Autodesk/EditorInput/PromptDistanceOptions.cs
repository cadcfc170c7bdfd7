// Stand-in for Autodesk.AutoCAD.EditorInput.PromptDistanceOptions: asks for a distance (typed as a number).
namespace Autodesk.AutoCAD.EditorInput
{
    public class PromptDistanceOptions : PromptOptions
    {
        public PromptDistanceOptions(string message) : base(message) { }
        public double DefaultValue { get; set; }
        public bool UseDefaultValue { get; set; }
        public bool AllowNegative { get; set; } = true;
        public bool AllowZero { get; set; } = true;
        public Autodesk.AutoCAD.Geometry.Point3d BasePoint { get; set; }
        public bool UseBasePoint { get; set; }
        public bool UseDashedLine { get; set; }
        public bool Only2d { get; set; }
    }
}
