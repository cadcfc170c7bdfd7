// Stand-in for Autodesk.AutoCAD.EditorInput.PromptOptions: a prompt's message, keywords and whether Enter alone
// is allowed.
namespace Autodesk.AutoCAD.EditorInput
{
    public abstract class PromptOptions
    {
        protected PromptOptions(string message) { Message = message ?? ""; }

        public string Message { get; set; }
        public KeywordCollection Keywords { get; } = new KeywordCollection();
        public bool AppendKeywordsToMessage { get; set; } = true;
        public bool AllowNone { get; set; }
        public bool AllowArbitraryInput { get; set; }

        public void SetMessageAndKeywords(string messageAndKeywords, string globalKeywords)
        {
            Message = messageAndKeywords;
            AppendKeywordsToMessage = false;
            // Local names here equal the global ones; AutoCAD takes them from the message's
            // bracketed list.
            foreach (var k in (globalKeywords ?? "").Split(new[] { ' ' }, System.StringSplitOptions.RemoveEmptyEntries)) Keywords.Add(k);
        }

        internal string FullMessage => AppendKeywordsToMessage ? Message.TrimEnd().TrimEnd(':') + Keywords.Display + ": " : Message;
    }
}
