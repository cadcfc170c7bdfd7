// Stand-in for Autodesk.AutoCAD.EditorInput.PromptDoubleOptions: options of a real-number prompt.
namespace Autodesk.AutoCAD.EditorInput
{
    public sealed class PromptDoubleOptions : PromptOptions
    {
        public PromptDoubleOptions(string message) : base(message) { }
        public double DefaultValue { get; set; }
        public bool UseDefaultValue { get; set; }
        public bool AllowNegative { get; set; } = true;
        public bool AllowZero { get; set; } = true;
    }
}
