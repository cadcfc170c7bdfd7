// Stand-in for the host's notice of the property selected in a pane (Bentley.ECObjects.UI.PropertySelectedChangedEventArgs):
// the selected property's value.
using System;
using Bentley.ECObjects.Instance;

namespace Bentley.ECObjects.UI
{
    public class PropertySelectedChangedEventArgs : EventArgs
    {
        public PropertySelectedChangedEventArgs(IECPropertyValue propertyValue)
        {
            PropertyValue = propertyValue;
        }

        public IECPropertyValue PropertyValue { get; }
    }
}
