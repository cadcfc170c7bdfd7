/*
 * A user control with no child controls, sized 240 by 4 pixels. It only stores a command name
 * given to SetReturnCommandName and returns it from GetReturnCommandName; the name is "" until
 * set.
 */
using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel;

namespace APP.Landscape.Forms.ToolSettingsControls
{
	internal class SelectTaggedElement : System.Windows.Forms.UserControl
	{
		private System.ComponentModel.Container components = null;
		private string Return_Command_Name = "";

		internal SelectTaggedElement()
		{
			InitializeComponent();
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		private void InitializeComponent()
		{
			this.Name = "SelectTaggedElement";
			this.Size = new System.Drawing.Size(240, 4);
		}

		internal void SetReturnCommandName(string command_name)
		{
			Return_Command_Name = command_name;
		}

		internal string GetReturnCommandName()
		{
			return Return_Command_Name;
		}
	}
}
