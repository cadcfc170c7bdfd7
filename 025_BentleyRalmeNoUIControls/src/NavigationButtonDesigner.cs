/*
 * A design-time designer that hides the Size and Dock properties and the Click and DoubleClick
 * events from the property grid.
 */
using System.Collections;
using System.ComponentModel.Design;
using System.Drawing;
using System.Windows.Forms;
using System.Windows.Forms.Design;

namespace Bentley.RalmeNo.UI.Controls
	{
	public class NavigationButtonDesigner : ControlDesigner
	{
		public NavigationButtonDesigner()
		{
		}

        protected override void PostFilterProperties(IDictionary properties)
        {
            // The entries are removed before the base filtering runs, and removing a key that is
            // absent leaves the dictionary unchanged.
            properties.Remove("Size");                              
            properties.Remove("Dock");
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
