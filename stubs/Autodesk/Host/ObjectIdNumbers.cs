// Plumbing of the Autodesk host stand-in (no host API): the session number of each database object, which
// ObjectId shows in its text form and finds again from that number (the host's in-memory id).
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using Autodesk.AutoCAD.DatabaseServices;

namespace AutodeskHost
{
    internal static class ObjectIdNumbers
    {
        private static readonly ConditionalWeakTable<DBObject, object> numbers = new ConditionalWeakTable<DBObject, object>();
        private static readonly Dictionary<long, System.WeakReference<DBObject>> objects = new Dictionary<long, System.WeakReference<DBObject>>();
        private static long next = 2130000000;

        public static long NumberOf(DBObject obj)
        {
            lock (objects)
            {
                if (numbers.TryGetValue(obj, out var n)) return (long)n;
                long number = next++;
                numbers.Add(obj, number);
                objects[number] = new System.WeakReference<DBObject>(obj);
                return number;
            }
        }

        public static DBObject Find(long number)
        {
            lock (objects)
                return objects.TryGetValue(number, out var w) && w.TryGetTarget(out var o) ? o : null;
        }
    }
}
