// Stand-in for the host's standard display-options custom attribute (Bentley.ECObjects.Standards.DisplayOptions): whether
// what it is applied to is hidden from users.
using Bentley.ECObjects.Instance;

namespace Bentley.ECObjects.Standards
{
    public class DisplayOptions : EncapsulatedECCustomAttribute<Bentley.ECObjects.Schema.IExtensibleMetadata, DisplayOptions>
    {
        public DisplayOptions(bool hidden)
        {
            Hidden = hidden;
        }

        public bool Hidden { get; }

        public override IECInstance CreatePopulatedCustomAttributeInstance()
        {
            IECInstance instance = StandardSchemas.Bentley_Standard_CustomAttributes["DisplayOptions"].CreateInstance();
            instance["Hidden"].NativeValue = Hidden;
            return instance;
        }
    }
}
