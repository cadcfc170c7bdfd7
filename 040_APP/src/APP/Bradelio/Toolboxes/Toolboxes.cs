/*
 * Creates a new ToolboxForms list, then looks up configuration keys CM_TOOLBOX1 through
 * CM_TOOLBOX9 through the application and skips each one whose expanded value is empty.
 */
using System;
using System.Collections;
using System.Windows.Forms;

using APP;

namespace APP.Bradelio.Toolboxes
{
	public class Toolboxes
	{
		internal ArrayList ToolboxForms = null;
		Application App = null;

		internal Toolboxes(Application app)
		{
			App = app;
		}

		internal void LoadToolboxes()
		{
			ToolboxForms = new ArrayList();

			for(int i=1; i<=9; i++)
			{
				string configKey = "CM_TOOLBOX" + i.ToString().Trim();

				if (App.ExpandConfigValue(configKey).Length <= 0)
				{
					continue;
				}
			}
		}
	}
}
