// Stand-in for Autodesk.AutoCAD.EditorInput.PromptStringOptions: options of a text prompt.
namespace Autodesk.AutoCAD.EditorInput
{
    public sealed class PromptStringOptions : PromptOptions
    {
        public PromptStringOptions(string message) : base(message) { }
        public bool AllowSpaces { get; set; }
        public string DefaultValue { get; set; } = "";
        public bool UseDefaultValue { get; set; }
    }
}
