// Stand-in for Autodesk.Civil.Runtime.ParamLong: an integer subassembly parameter, with the named choices
// (enum data) a list parameter offers.
using System.Collections.Generic;

namespace Autodesk.Civil.Runtime
{
    public class ParamLong : Param<int>
    {
        internal ParamLong(string key, int value) : base(key, value) { }

        /// <summary>The named choices of the parameter: name, display name, value.</summary>
        public List<(string Name, string DisplayName, int Value)> EnumData { get; } = new List<(string, string, int)>();

        public void AddEnumData(string name, string displayName, int value) => EnumData.Add((name, displayName, value));
    }
}
