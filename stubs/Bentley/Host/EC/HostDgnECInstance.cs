// Stand-in for the host's EC instance of a design file's or model's own properties (the IDgnECInstance that
// DgnECManager.GetFileProperties / GetModelProperties give): an instance of a class with one string property a value.
using System.Collections.Generic;
using System.Linq;
using Bentley.ECObjects.Schema;

namespace Bentley.Host.EC
{
    public sealed class HostDgnECInstance : HostDgnECValueInstance
    {
        /// <summary>An instance of the class of that name holding the values (in their order).</summary>
        public HostDgnECInstance(string className, IEnumerable<KeyValuePair<string, string>> properties)
        {
            ECClass ecClass = new ECClass(className);
            List<KeyValuePair<string, string>> list = properties.ToList();
            foreach (KeyValuePair<string, string> property in list)
                ecClass.Add(new ECProperty(property.Key, ECObjects.ECObjects.StringType));
            values = ecClass.CreateInstance();
            foreach (KeyValuePair<string, string> property in list)
                values.GetPropertyValue(property.Key).NativeValue = property.Value;
        }

        /// <summary>A file's or a model's properties are held by no element.</summary>
        public override Bentley.DgnPlatformNET.Elements.Element Element
        {
            get { return null; }
        }
    }
}
