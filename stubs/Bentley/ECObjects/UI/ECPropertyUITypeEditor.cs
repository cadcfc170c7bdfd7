// Stand-in for the host's property pane editor with EC-aware editing (Bentley.ECObjects.UI.ECPropertyUITypeEditor): the
// pane edits and paints a value through the value-aware members; by default the value is left as it is and not painted.
using System;
using System.ComponentModel;
using System.Drawing.Design;
using Bentley.ECObjects.Instance;

namespace Bentley.ECObjects.UI
{
    public abstract class ECPropertyUITypeEditor : UITypeEditor
    {
        public virtual object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value, IECPropertyValue propertyValue, ECEnumerablePropertyDescriptor propertyDescriptor)
        {
            return value;
        }

        public virtual bool GetPaintValueSupported(ITypeDescriptorContext context, IECPropertyValue propertyValue, ECEnumerablePropertyDescriptor propertyDescriptor)
        {
            return false;
        }

        public virtual void PaintValue(PaintValueEventArgs args, IECPropertyValue propertyValue, ECEnumerablePropertyDescriptor propertyDescriptor)
        {
        }
    }
}
