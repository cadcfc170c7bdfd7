// Plumbing of the Autodesk host stand-in (no host API): the saved state of a database object. The drawing file
// and transaction roll-back both use it: every public read/write property of a plain type (not marked
// [HostTransient]), plus the object's erased flag, extended data and owned list.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using Autodesk.AutoCAD.DatabaseServices;

namespace AutodeskHost
{
    internal sealed class ObjectState
    {
        private static readonly Dictionary<Type, PropertyInfo[]> cache = new Dictionary<Type, PropertyInfo[]>();

        [ThreadStatic] internal static bool Restoring;

        private DBObject target;
        private Dictionary<PropertyInfo, object> values;
        private bool erased;
        private List<TypedValue> xdata;
        private List<DBObject> owned;

        internal static PropertyInfo[] SavedProperties(Type type)
        {
            lock (cache)
            {
                if (!cache.TryGetValue(type, out var props))
                {
                    props = type.GetProperties(BindingFlags.Public | BindingFlags.Instance)
                        .Where(p => p.CanRead && p.CanWrite && p.GetSetMethod() != null && p.GetIndexParameters().Length == 0
                                    && p.GetCustomAttribute<HostTransientAttribute>() == null && DrawingFile.IsPlain(p.PropertyType))
                        .OrderBy(p => p.MetadataToken)
                        .ToArray();
                    cache[type] = props;
                }
                return props;
            }
        }

        internal static ObjectState Capture(DBObject obj)
        {
            var s = new ObjectState { target = obj, values = new Dictionary<PropertyInfo, object>() };
            foreach (var p in SavedProperties(obj.GetType())) s.values[p] = p.GetValue(obj);
            s.erased = obj.erased;
            s.xdata = obj.xdata.ToList();
            s.owned = obj.owned.ToList();
            return s;
        }

        internal void Restore()
        {
            foreach (var kv in values) kv.Key.SetValue(target, kv.Value);
            target.erased = erased;
            target.xdata = xdata.ToList();
            target.owned.Clear();
            target.owned.AddRange(owned);
        }
    }
}
