// Stand-in for the host's notice of a changed EC value (Bentley.ECObjects.Instance.ECPropertyValueChangedEventArgs).
using System;

namespace Bentley.ECObjects.Instance
{
    public class ECPropertyValueChangedEventArgs : EventArgs
    {
        public ECPropertyValueChangedEventArgs(IECPropertyValue propertyValue)
        {
            PropertyValue = propertyValue;
        }

        public IECPropertyValue PropertyValue { get; }
    }
}
