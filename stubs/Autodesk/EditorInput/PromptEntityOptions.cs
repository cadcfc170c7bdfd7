// Stand-in for Autodesk.AutoCAD.EditorInput.PromptEntityOptions: options of an entity prompt (an entity is
// picked by typing its handle, as LIST prints it) and the entity classes it accepts.
using System;
using System.Collections.Generic;

namespace Autodesk.AutoCAD.EditorInput
{
    public sealed class PromptEntityOptions : PromptOptions
    {
        internal readonly List<(Type type, bool exactMatch)> allowed = new List<(Type, bool)>();

        public PromptEntityOptions(string message) : base(message) { }
        public string RejectMessage { get; private set; } = "Invalid selection.";
        public void SetRejectMessage(string message) => RejectMessage = message;
        public void AddAllowedClass(Type type, bool exactMatch) => allowed.Add((type, exactMatch));
        public void RemoveAllowedClass(Type type) => allowed.RemoveAll(a => a.type == type);
    }
}
