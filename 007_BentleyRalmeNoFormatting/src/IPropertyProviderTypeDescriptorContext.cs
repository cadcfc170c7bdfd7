using System.ComponentModel;

using Bentley.ECObjects.Instance;

namespace Bentley.RalmeNo.Formatting
    {
    /// <summary>
    /// A type descriptor context (or a control standing for one) that knows the EC property value being converted
    /// (BaseECTypeConverter asks it first, before the property descriptor).
    /// </summary>
    public interface IPropertyProviderTypeDescriptorContext
        {
        IECPropertyValue PropertValue { get; }
        }
    }
