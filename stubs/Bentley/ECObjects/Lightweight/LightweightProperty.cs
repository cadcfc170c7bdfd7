// Stand-in for the host's lightweight property (Bentley.ECObjects.Lightweight.LightweightProperty): an EC property whose
// values come from its type's delegates, handed the property's own data (propertyData) and the instance's data.
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.Lightweight
{
    public class LightweightProperty : ECProperty
    {
        public LightweightProperty(string name, LightweightType type, object propertyData)
            : base(name, type)
        {
            PropertyData = propertyData;
        }

        /// <summary>A property of any lightweight value type (a struct or array type as well).</summary>
        public LightweightProperty(string name, IECType type, object propertyData)
            : base(name, type)
        {
            PropertyData = propertyData;
        }

        public object PropertyData { get; }

        /// <summary>A read-only property's value cannot be edited in a property pane.</summary>
        public bool IsReadOnly { get; set; }
    }
}
