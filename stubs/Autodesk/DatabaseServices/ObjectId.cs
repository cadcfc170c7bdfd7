// Stand-in for Autodesk.AutoCAD.DatabaseServices.ObjectId: the session reference to a database object.
using System;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public struct ObjectId : IEquatable<ObjectId>
    {
        internal ObjectId(DBObject obj) { Target = obj; }

        /// <summary>The id of the object with that session number (OldIdPtr, as ToString shows it); null when none.</summary>
        public ObjectId(System.IntPtr oldId) : this(AutodeskHost.ObjectIdNumbers.Find(oldId.ToInt64())) { }
        public ObjectId(long oldId) : this(AutodeskHost.ObjectIdNumbers.Find(oldId)) { }

        /// <summary>The object's number in this session (the host's in-memory id).</summary>
        public System.IntPtr OldIdPtr => Target == null ? System.IntPtr.Zero : new System.IntPtr(AutodeskHost.ObjectIdNumbers.NumberOf(Target));

        internal DBObject Target { get; }

        public static ObjectId Null => default(ObjectId);

        public bool IsNull => Target == null;
        public bool IsValid => Target != null && Target.Database != null;
        public bool IsErased => Target != null && Target.IsErased;
        public bool IsEffectivelyErased => IsErased;
        public Handle Handle => Target?.Handle ?? new Handle(0);
        public Database Database => Target?.Database;
        public Database OriginalDatabase => Database;

        /// <summary>The class of the object (its .NET type in the stand-in).</summary>
        public Autodesk.AutoCAD.Runtime.RXClass ObjectClass => Target == null ? null : Autodesk.AutoCAD.Runtime.RXClass.GetClass(Target.GetType());

        /// <summary>Opens the object in the database's top transaction.</summary>
        public DBObject GetObject(OpenMode mode) => GetObject(mode, false);

        public DBObject GetObject(OpenMode mode, bool openErased)
        {
            if (Target == null) throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.NullObjectId);
            var tr = Target.Database?.TransactionManager.TopTransaction;
            if (tr != null) return tr.GetObject(this, mode, openErased);
            if (Target.IsErased && !openErased) throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.WasErased);
            return Target;
        }

        /// <summary>Opens the object outside any transaction (the host's older open/close way).</summary>
        public DBObject Open(OpenMode mode)
        {
            if (Target == null) throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.NullObjectId);
            if (Target.IsErased) throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.WasErased);
            return Target;
        }

        public bool Equals(ObjectId other) => ReferenceEquals(Target, other.Target);
        public override bool Equals(object obj) => obj is ObjectId id && Equals(id);
        public override int GetHashCode() => Target == null ? 0 : Target.GetHashCode();
        public static bool operator ==(ObjectId a, ObjectId b) => a.Equals(b);
        public static bool operator !=(ObjectId a, ObjectId b) => !a.Equals(b);
        /// <summary>"(number)": the object's session number, as the host shows an id.</summary>
        public override string ToString() => "(" + OldIdPtr.ToInt64().ToString(System.Globalization.CultureInfo.InvariantCulture) + ")";
    }
}
