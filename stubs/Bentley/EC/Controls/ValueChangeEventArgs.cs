// Stand-in for the host's notice of an editor's value change (Bentley.EC.Controls.ValueChangeEventArgs): the old and
// the new value.
using System;

namespace Bentley.EC.Controls
{
    public class ValueChangeEventArgs : EventArgs
    {
        public ValueChangeEventArgs(object oldValue, object newValue)
        {
            OldValue = oldValue;
            NewValue = newValue;
        }

        public object OldValue { get; }

        public object NewValue { get; }
    }
}
