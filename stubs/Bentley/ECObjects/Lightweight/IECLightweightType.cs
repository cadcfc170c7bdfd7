// Stand-in for the host's lightweight value type contract (Bentley.ECObjects.Lightweight.IECLightweightType): a type whose
// values are read and written on the instance's own data.
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.Lightweight
{
    public interface IECLightweightType : IECType
    {
        ReadOnlyDelegate IsReadOnlyDelegate { get; set; }
        object GetNativeValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal);
        double GetDoubleValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal);
        string GetXmlStringValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal);
        void SetNativeValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, object value);
        void SetStringValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, string value);
        void SetXmlStringValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, string value);
    }
}
