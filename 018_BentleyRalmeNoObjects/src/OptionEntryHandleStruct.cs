using Bentley.ECObjects.Instance;

namespace Bentley.RalmeNo.Objects
{
    /// <summary>
    /// The other half of OptionEntryHandle's struct serialization: the handle read back from a struct value (a
    /// lightweight one holds the handle itself; another holds its IntValue and IsFrozen members, as EntrySchema
    /// declares them).
    /// </summary>
    public partial class OptionEntryHandle
    {
        bool IECStructSerializer.LoadFromStruct (IECStructValue iecStruct, object context)
        {
            OptionEntryHandle held = iecStruct.NativeValue as OptionEntryHandle;
            if (held != null)
            {
                Assign (held);
                return true;
            }

            IECPropertyValue intValue = iecStruct["IntValue"];
            IECPropertyValue isFrozen = iecStruct["IsFrozen"];
            if (intValue == null || intValue.IsNull)
                return false;
            Assign (new OptionEntryHandle (intValue.IntValue, isFrozen != null && !isFrozen.IsNull && (bool)isFrozen.NativeValue));
            return true;
        }
    }
}
