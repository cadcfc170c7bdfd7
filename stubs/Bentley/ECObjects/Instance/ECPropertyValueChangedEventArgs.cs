// Stand-in for the host's notice of a changed EC value (Bentley.ECObjects.Lightweight.ECPropertyValueChangedEventArgs).
using System;
using Bentley.ECObjects.Instance;

namespace Bentley.ECObjects.Lightweight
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
