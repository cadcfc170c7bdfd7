/*
 * Declares three internal contracts: one holds a single untyped entry, and two get and set an
 * entry object or integer format flags, each addressed by the same instance data, property data,
 * array index and EC property value.
 */
namespace Bentley.RalmeNo.Formatting
    {
    internal interface IEntryProvider
        {
        object Entry { get; set; }
        }

    internal interface IEntryProviderType
        {
        object GetEntry (object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal);
        void SetEntry (object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal, object value);
        }

    internal interface IFormatFlagsProviderType
        {
        int GetFormatFlags (object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal);
        void SetFormatFlags (object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal, int flags);
        }
    }
