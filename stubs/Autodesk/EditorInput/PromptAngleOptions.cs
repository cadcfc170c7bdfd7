// Stand-in for Autodesk.AutoCAD.EditorInput.PromptAngleOptions: asks for an angle (typed in degrees; the result
// is in radians, as the host gives it).
namespace Autodesk.AutoCAD.EditorInput
{
    public class PromptAngleOptions : PromptOptions
    {
        public PromptAngleOptions(string message) : base(message) { }
        public bool AllowZero { get; set; } = true;
        public double DefaultValue { get; set; }
        public bool UseDefaultValue { get; set; }
        public Autodesk.AutoCAD.Geometry.Point3d BasePoint { get; set; }
        public bool UseBasePoint { get; set; }
        public bool UseDashedLine { get; set; }
    }
}
