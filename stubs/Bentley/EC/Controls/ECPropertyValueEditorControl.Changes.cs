// Stand-in for the host's change events of an EC value editor (Bentley.EC.Controls.ECPropertyValueEditorControl
// BeforeChange/AfterChange), for 019's float editor: when typed text is taken, listeners hear before the value is
// written and, when it changed, after.
using System;
using System.ComponentModel;

namespace Bentley.EC.Controls
{
    public partial class ECPropertyValueEditorControl
    {
        public event EventHandler<ValueChangeEventArgs> BeforeChange;

        public event EventHandler<ValueChangeEventArgs> AfterChange;

        protected override void OnValidating(CancelEventArgs e)
        {
            object oldValue = PropertyValue?.NativeValue;
            BeforeChange?.Invoke(this, new ValueChangeEventArgs(oldValue, Value));
            base.OnValidating(e);
            object newValue = PropertyValue?.NativeValue;
            if (!e.Cancel && !Equals(oldValue, newValue))
                AfterChange?.Invoke(this, new ValueChangeEventArgs(oldValue, newValue));
        }
    }
}
