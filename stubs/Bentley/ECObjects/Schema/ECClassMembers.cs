// Stand-in for more of the host's EC class (Bentley.ECObjects.Schema.ECClass/IECClass), for 019's published schemas: a
// class made as a struct or not (with a base class), a property added by name and type, whether its display label
// was set, and its "don't show null properties" mark (a custom attribute).
using Bentley.ECObjects.Instance;
using Bentley.Host.EC;

namespace Bentley.ECObjects.Schema
{
    public partial class ECClass
    {
        public ECClass(string name, bool isStruct)
            : this(name)
        {
            IsStruct = isStruct;
        }

        public ECClass(string name, IECClass baseClass, bool isStruct)
            : this(name, isStruct)
        {
            if (baseClass != null)
                AddBaseClass(baseClass);
        }
    }

    public static class ECClassMembers
    {
        private const string DontShowNullPropertiesName = "DontShowNullProperties";

        extension(IECClass ecClass)
        {
            public IECProperty AddProperty(string name, IECType type)
            {
                ECProperty property = new ECProperty(name, type);
                ecClass.Add(property);
                return property;
            }

            /// <summary>True when the display label was set to something other than the name.</summary>
            public bool IsDisplayLabelDefined => !string.IsNullOrEmpty(ecClass.DisplayLabel) && ecClass.DisplayLabel != ecClass.Name;

            public bool GetDontShowNullProperties() => ecClass.GetCustomAttributes(DontShowNullPropertiesName) != null;

            public void SetDontShowNullProperties()
            {
                ecClass.SetCustomAttribute(new ECClass(DontShowNullPropertiesName) { IsCustomAttribute = true }.CreateInstance());
            }
        }
    }
}
