// Stand-in for the civil ambient settings' typed values (the host's PropertyInt32, PropertyEnum<T>): a value kept
// in the drawing's header under its setting name, with the default it has until set.
using System;
using System.Globalization;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.Civil.Settings
{
    public class AmbientProperty<T>
    {
        private readonly Database db;
        private readonly string key;
        private readonly T defaultValue;

        internal AmbientProperty(Database db, string key, T defaultValue) { this.db = db; this.key = key; this.defaultValue = defaultValue; }

        public T Value
        {
            get
            {
                var s = db.GetHeaderValue(key);
                if (s == null) return defaultValue;
                return typeof(T).IsEnum ? (T)Enum.Parse(typeof(T), s) : (T)Convert.ChangeType(s, typeof(T), CultureInfo.InvariantCulture);
            }
            set => db.SetHeaderValue(key, Convert.ToString(value, CultureInfo.InvariantCulture));
        }
    }
}
