// Stand-in for the host's EC class (Bentley.ECObjects.Schema.IECClass): named properties, custom attributes, and the
// instances made from it. A class is also the type of a struct property (its value holds the class's properties).
using System.Collections.Generic;
using Bentley.ECObjects.Instance;

namespace Bentley.ECObjects.Schema
{
    public interface IECClass : IEnumerable<IECProperty>, IECType
    {
        string Name { get; }
        string DisplayLabel { get; set; }
        IECSchema Schema { get; }

        void Add(IECProperty property);

        /// <summary>The property of that name; null when the class has none.</summary>
        IECProperty this[string propertyName] { get; }

        void SetCustomAttribute(IECInstance attribute);

        /// <summary>The custom attribute whose class has that name; null when none is set.</summary>
        IECInstance GetCustomAttributes(string attributeClassName);

        /// <summary>A new instance of the class with every property null.</summary>
        IECInstance CreateInstance();

        /// <summary>The classes this one derives from.</summary>
        IECClass[] BaseClasses { get; }

        /// <summary>True when this class is the given one or derives from it.</summary>
        bool Is(IECClass testClass);

        bool IsStruct { get; set; }
        bool IsDomainClass { get; set; }
        bool IsCustomAttribute { get; set; }
        bool HasBaseClasses { get; }
        string Description { get; set; }

        /// <summary>Every custom attribute of the class and its base classes.</summary>
        IECInstance[] GetCustomAttributes();

        void AddBaseClass(IECClass baseClass);

        /// <summary>The class's properties, with the base classes' ones when asked.</summary>
        IEnumerable<IECProperty> Properties(bool includeBaseClassProperties);

        /// <summary>A member of an array of this class at the index.</summary>
        IECPropertyValue CreateArrayMember(IECArrayValue owningArray, int arrayIndex);
    }
}
