// Stand-in for Autodesk.AutoCAD.EditorInput.JigPrompts: the jig's input; a point is the next typed point.
namespace Autodesk.AutoCAD.EditorInput
{
    public class JigPrompts
    {
        private readonly Editor editor;
        internal JigPrompts(Editor editor) { this.editor = editor; }

        /// <summary>The last point read (the jig reads once per drag in the stand-in).</summary>
        internal PromptPointResult Last { get; private set; }

        public PromptPointResult AcquirePoint(JigPromptPointOptions options)
        {
            if (Last == null) Last = editor.GetPoint(new PromptPointOptions(options.Message ?? ""));
            return Last;
        }
    }
}
