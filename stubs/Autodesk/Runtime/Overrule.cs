// Stand-in for Autodesk.AutoCAD.Runtime.Overrule: overrules registered per runtime class, with the global switch.
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.AutoCAD.Runtime
{
    public abstract class Overrule : RXObject, System.IDisposable
    {
        private static readonly List<(RXClass cls, Overrule rule)> registered = new List<(RXClass, Overrule)>();

        /// <summary>Whether overrules are applied at all.</summary>
        public static bool Overruling { get; set; }

        public static void AddOverrule(RXClass targetClass, Overrule overrule, bool addAtLast)
        {
            if (addAtLast) registered.Add((targetClass, overrule)); else registered.Insert(0, (targetClass, overrule));
        }

        public static void RemoveOverrule(RXClass targetClass, Overrule overrule) => registered.RemoveAll(r => r.cls == targetClass && r.rule == overrule);

        /// <summary>The overrules that apply to an object of the given type (stand-in only).</summary>
        public static IEnumerable<Overrule> For(System.Type type) =>
            Overruling ? registered.Where(r => r.cls.Type.IsAssignableFrom(type)).Select(r => r.rule).ToList() : Enumerable.Empty<Overrule>();

        public virtual bool IsApplicable(RXObject overruledSubject) => true;
        public void SetCustomFilter() { }
        public void Dispose() { }
    }
}
