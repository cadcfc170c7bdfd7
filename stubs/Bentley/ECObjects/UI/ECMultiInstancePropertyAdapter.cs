// Stand-in for the host's property pane adapter of a property over several instances
// (Bentley.ECObjects.UI.ECMultiInstancePropertyAdapter): the text shown where the selected values differ, and the value a
// pane's type descriptor context stands for (its component when that is a value, else the first value of its descriptor).
using System.ComponentModel;
using System.Linq;
using Bentley.ECObjects.Instance;

namespace Bentley.ECObjects.UI
{
    public static class ECMultiInstancePropertyAdapter
    {
        public static string VariesString
        {
            get { return "*Varies*"; }
        }

        /// <summary>The value the context stands for; null when it names none.</summary>
        public static IECPropertyValue GetPropertyValueFromContext(ITypeDescriptorContext context)
        {
            IECPropertyValue value = context.Instance as IECPropertyValue;
            if (value != null)
                return value;
            ECEnumerablePropertyDescriptor descriptor = context.PropertyDescriptor as ECEnumerablePropertyDescriptor;
            return descriptor == null ? null : descriptor.FirstOrDefault();
        }
    }
}
