// Stand-in for the host's EC property (Bentley.ECObjects.Schema.IECProperty).
using Bentley.ECObjects.Instance;

namespace Bentley.ECObjects.Schema
{
    public interface IECProperty
    {
        string Name { get; }
        IECType Type { get; }
        string DisplayLabel { get; set; }

        /// <summary>Named values kept with the property for its users (for example "do not persist").</summary>
        System.Collections.Generic.Dictionary<string, object> ExtendedDataValueSetter { get; }

        void SetCustomAttribute(IECInstance attribute);

        /// <summary>The custom attribute whose class has that name; null when none is set.</summary>
        IECInstance GetCustomAttributes(string attributeClassName);

        /// <summary>The custom attribute of that class in that schema; null when none is set.</summary>
        IECInstance GetCustomAttributes(string schemaName, string attributeClassName);

        /// <summary>The custom attribute of that class; null when none is set.</summary>
        IECInstance GetCustomAttributes(IECClass attributeClass);

        /// <summary>Every custom attribute set on the property.</summary>
        IECInstance[] GetCustomAttributes();
    }
}
