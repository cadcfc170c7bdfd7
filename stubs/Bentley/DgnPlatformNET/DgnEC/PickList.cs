// Stand-in for the host's pick list (Bentley.DgnPlatformNET.DgnEC.PickList; 216_Signals lists its label border styles in
// one): a named list of values.
using System.Collections.Generic;

namespace Bentley.DgnPlatformNET.DgnEC
{
    public class PickList
    {
        private readonly List<string> values = new List<string>();

        internal PickList(string name)
        {
            Name = name;
        }

        public string Name { get; }

        internal IEnumerable<string> Values
        {
            get { return values; }
        }

        public bool AddValue(string value)
        {
            if (values.Contains(value))
                return false;
            values.Add(value);
            return true;
        }
    }
}
