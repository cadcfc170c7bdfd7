// Stand-in for the host's COM text node object: the node's lines, numbered from 1.
using System;
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed class TextNodeElementObject : ElementObject, TextNodeElement, global::MicroStationDGN.TextNodeElement
    {
        internal TextNodeElementObject(ElementData data) : base(data) { }

        private string[] Lines
        {
            get { string text; return Pending.TryGetValue(TextData.Key, out text) && text.Length > 0 ? text.Split('\n') : new string[0]; }
        }

        public int TextLinesCount
        {
            get { return Lines.Length; }
        }

        /// <summary>Adds a line at the end of the node.</summary>
        public void AddTextLine(string Text)
        {
            string[] lines = Lines;
            System.Array.Resize(ref lines, lines.Length + 1);
            lines[lines.Length - 1] = Text;
            Set(TextData.Key, TextData.Join(lines));
        }

        int TextNodeElement.MdlElementDescrP(bool Rewrite)
        {
            return (int)MdlElementDescrP(Rewrite);
        }

        public void DeleteAllTextLines()
        {
            Pending[TextData.Key] = string.Empty;
        }

        /// <summary>
        /// Every line becomes a Text element at the node's own points and values, so in this stub
        /// all lines share the node's origin, unlike MicroStation, where each line element has its
        /// own origin.
        /// </summary>
        public ElementEnumerator GetSubElements()
        {
            System.Collections.Generic.List<_Element> texts = new System.Collections.Generic.List<_Element>();
            foreach (string line in Lines)
            {
                ElementData text = new ElementData { Type = "Text", Level = Data.Level };
                text.Points.AddRange(Data.Points);
                foreach (var value in Data.Values)
                    text.Values[value.Key] = value.Value;
                text.Values[TextData.Key] = line;
                texts.Add(From(text));
            }
            return new ElementEnumerator(texts);
        }

        public string get_TextLine(int Index)
        {
            return Lines[Index - 1];
        }

        public void set_TextLine(int Index, string Value)
        {
            string[] lines = Lines;
            if (Index < 1 || Index > lines.Length)
                throw new ArgumentOutOfRangeException("Index");
            lines[Index - 1] = Value;
            Pending[TextData.Key] = TextData.Join(lines);
        }
    }
}
