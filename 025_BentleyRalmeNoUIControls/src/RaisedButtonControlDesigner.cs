/*
 * A design-time designer that hides the Text, BackColor and ForeColor properties and the Click and
 * DoubleClick events, so the designer's property grid does not offer them for the control.
 */
using System.Collections.Generic;
using System.Drawing.Design;
using System.Windows.Forms.Design;
using System.Collections;


namespace Bentley.RalmeNo.UI.Controls
{
    public class RaisedButtonControlDesigner : ControlDesigner
    {
        public RaisedButtonControlDesigner() : base()
        {
            
        }

        protected override void PostFilterProperties(IDictionary properties)
        {
            properties.Remove("Text");
            properties.Remove("BackColor");
            properties.Remove("ForeColor");
            // The entries are removed before the base post-filter call runs.
            base.PostFilterProperties(properties);
        }

        protected override void PostFilterEvents(IDictionary events)
        {
            events.Remove("Click");
            events.Remove("DoubleClick");
            base.PostFilterEvents(events);
        }




    }
}
