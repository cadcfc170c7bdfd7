// Stand-in for the host's lightweight class as a lightweight value type (Bentley.ECObjects.Lightweight.LightweightClass
// as IECLightweightType), for 009's struct arrays (interval markers, polygon and PI vertices, intersection points): a
// struct class is the element type of a lightweight array. A struct's value has no single native, double or string
// form: it is read and written member by member through the class's own properties (LightweightStructValue).
using Bentley.ECObjects.Instance;

namespace Bentley.ECObjects.Lightweight
{
    public partial class LightweightClass : IECLightweightType
    {
        public ReadOnlyDelegate IsReadOnlyDelegate { get; set; }

        public object GetNativeValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            throw new ECObjectsException.CantConvert(Name, "object");
        }

        public double GetDoubleValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            throw new ECObjectsException.CantConvert(Name, "double");
        }

        public string GetXmlStringValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            throw new ECObjectsException.CantConvert(Name, "XmlString");
        }

        public void SetNativeValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, object value)
        {
            throw new ECObjectsException.CantConvert("object", Name);
        }

        public void SetStringValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, string value)
        {
            throw new ECObjectsException.CantConvert("string", Name);
        }

        public void SetXmlStringValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, string value)
        {
            throw new ECObjectsException.CantConvert("XmlString", Name);
        }
    }
}
