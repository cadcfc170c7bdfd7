// Stand-in for Autodesk.AutoCAD.EditorInput.PromptKeywordOptions: options of a keyword-only prompt.
namespace Autodesk.AutoCAD.EditorInput
{
    public sealed class PromptKeywordOptions : PromptOptions
    {
        public PromptKeywordOptions(string message) : base(message) { }
        public PromptKeywordOptions(string messageAndKeywords, string globalKeywords) : base(messageAndKeywords)
        {
            SetMessageAndKeywords(messageAndKeywords, globalKeywords);
        }
    }
}
