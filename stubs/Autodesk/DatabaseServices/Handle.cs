// Stand-in for Autodesk.AutoCAD.DatabaseServices.Handle: an object's number within its drawing (hexadecimal in
// text), kept across saves.
using System;
using System.Globalization;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public struct Handle : IEquatable<Handle>
    {
        public Handle(long value) { Value = value; }
        public long Value { get; }

        public bool Equals(Handle h) => h.Value == Value;
        public override bool Equals(object obj) => obj is Handle h && Equals(h);
        public override int GetHashCode() => Value.GetHashCode();
        public static bool operator ==(Handle a, Handle b) => a.Value == b.Value;
        public static bool operator !=(Handle a, Handle b) => a.Value != b.Value;
        public override string ToString() => Value.ToString("X", CultureInfo.InvariantCulture);

        public static Handle Parse(string hex) => new Handle(long.Parse(hex, NumberStyles.HexNumber, CultureInfo.InvariantCulture));
    }
}
