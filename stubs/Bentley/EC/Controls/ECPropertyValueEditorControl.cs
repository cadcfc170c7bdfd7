// Stand-in for the host's editor of one EC value (Bentley.EC.Controls.ECPropertyValueEditorControl): a type editor
// control initialized from an EC value and the pane descriptor that covers it; the value it shows is the descriptor's.
using System.ComponentModel;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.UI;
using Bentley.UI.Controls.WinForms;

namespace Bentley.EC.Controls
{
    public partial class ECPropertyValueEditorControl : TypeEditorControl
    {
        private IECPropertyValue propertyValue;

        public ECPropertyValueEditorControl()
        {
        }

        public ECPropertyValueEditorControl(IECPropertyValue propertyValue, PropertyDescriptor propertyDescriptor)
        {
            if (propertyDescriptor != null)
                InitializeControl(propertyValue, propertyDescriptor);
        }

        /// <summary>Edits the value with the editor service of an existing control.</summary>
        public ECPropertyValueEditorControl(IECPropertyValue propertyValue, PropertyDescriptor propertyDescriptor, ECPropertyValueEditorControl existing)
            : base(existing.TypeEditorService)
        {
            if (propertyDescriptor != null)
                InitializeControl(propertyValue, propertyDescriptor);
        }

        /// <summary>The EC value the control edits.</summary>
        public IECPropertyValue PropertyValue
        {
            get { return propertyValue; }
        }

        /// <summary>Edits the value through a descriptor of its own.</summary>
        public virtual void InitializeControl(IECPropertyValue propertyValue)
        {
            InitializeControl(propertyValue, ECPropertyDescriptorFactory.GetPropertyDescriptor(propertyValue));
        }

        public void InitializeControl(IECPropertyValue propertyValue, PropertyDescriptor propertyDescriptor)
        {
            this.propertyValue = propertyValue;
            InitializeControl(propertyDescriptor, propertyDescriptor.GetValue(propertyValue));
        }
    }
}
