// Stand-in for Autodesk.AutoCAD.DatabaseServices.TypedValue: one value of a result buffer with its DXF group code.
using System;

namespace Autodesk.AutoCAD.DatabaseServices
{
    /// <summary>
    /// Equality compares the code and the boxed value with object.Equals, so arrays compare by
    /// reference.
    /// </summary>
    public struct TypedValue : IEquatable<TypedValue>
    {
        public TypedValue(int typeCode) : this(typeCode, null) { }
        public TypedValue(int typeCode, object value) { TypeCode = (short)typeCode; Value = value; }

        public short TypeCode { get; }
        public object Value { get; }

        public bool Equals(TypedValue other) => other.TypeCode == TypeCode && Equals(other.Value, Value);
        public override bool Equals(object obj) => obj is TypedValue tv && Equals(tv);
        public override int GetHashCode() => TypeCode ^ (Value?.GetHashCode() ?? 0);
        public static bool operator ==(TypedValue a, TypedValue b) => a.Equals(b);
        public static bool operator !=(TypedValue a, TypedValue b) => !a.Equals(b);
        public override string ToString() => "(" + TypeCode + "," + Value + ")";
    }
}
