// Stand-in for Autodesk.AutoCAD.Runtime.RXClass: the runtime class of a database object; in the stand-in it
// wraps the object's .NET type (Name is the type name, e.g. "Line"; DxfName its upper-case form).
using System;

namespace Autodesk.AutoCAD.Runtime
{
    public sealed class RXClass
    {
        private RXClass(Type type) { Type = type; }

        internal Type Type { get; }

        public string Name => "AcDb" + Type.Name;
        /// <summary>The DXF name of the class: the .NET type name in upper case, but for the names below.</summary>
        public string DxfName
        {
            get
            {
                for (var t = Type; t != null; t = t.BaseType)
                    if (DxfNames.TryGetValue(t.Name, out var n)) return n;
                return Type.Name.ToUpperInvariant();
            }
        }

        private static readonly System.Collections.Generic.Dictionary<string, string> DxfNames = new System.Collections.Generic.Dictionary<string, string>
        {
            { "DBText", "TEXT" }, { "BlockReference", "INSERT" }, { "Polyline", "LWPOLYLINE" }, { "Polyline2d", "POLYLINE" },
            { "Polyline3d", "POLYLINE" }, { "DBPoint", "POINT" }, { "MText", "MTEXT" }, { "Xrecord", "XRECORD" },
            { "DBDictionary", "DICTIONARY" }, { "LayerTableRecord", "LAYER" }, { "BlockTableRecord", "BLOCK_RECORD" }, { "Alignment", "AECC_ALIGNMENT" },
            { "Structure", "AECC_STRUCTURE" }, { "Pipe", "AECC_PIPE" }, { "NoteLabel", "AECC_GENERAL_NOTE_LABEL" },
        };

        public static RXClass GetClass(Type type) => new RXClass(type);

        public bool IsDerivedFrom(RXClass other) => other != null && other.Type.IsAssignableFrom(Type);

        public override bool Equals(object obj) => obj is RXClass c && c.Type == Type;
        public override int GetHashCode() => Type.GetHashCode();
        public static bool operator ==(RXClass a, RXClass b) => ReferenceEquals(a, b) || (!ReferenceEquals(a, null) && a.Equals(b));
        public static bool operator !=(RXClass a, RXClass b) => !(a == b);
    }
}
