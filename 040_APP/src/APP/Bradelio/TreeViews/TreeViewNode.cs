/*
 * A WinForms tree node that carries menu-entry settings as strings: a kind, several command and
 * image strings, a tooltip and a shortcut. Each string setter turns null into an empty string, so
 * the getters never return null. Setting the kind to "SubMenu", "MenuItem" or "Separator" calls
 * the matching formatting method. The constructor clears the text and formats the node as a menu
 * item.
 */
using System.Windows.Forms;

namespace APP.Bradelio.TreeViews
{
	internal class TreeViewNode : TreeNode 
	{
		#region Funktionen
		internal string miType
		{
			set
			{
				// Null is stored as empty, so the comparisons below need no null check.
				mi_type = value==null ? string.Empty : value;

				if (mi_type == "SubMenu") 
				{
					FormatAsSubMenu();
					return;
				}
				if (mi_type == "MenuItem")
				{
					FormatAsMenuItem();
					return;
				}
				// Any other value, such as "" or "submenu" in a different case, is stored but
				// calls no formatting method, so the node keeps its current look.
				if (mi_type == "Separator")
				{
					FormatAsSeparator();
					return;
				}
			}

			get
			{
				return mi_type;
			}
		}
		internal string miUstnCommand
		{
			get
			{
				return mi_ustn_command;
			}
			set
			{
				mi_ustn_command = value == null ? string.Empty : value;
			}
		}
		internal string miUstnImageCommand
		{
			get
			{
				return mi_ustn_image_command;
			}
			set
			{
				mi_ustn_image_command = value == null ? string.Empty : value;
			}
		}
		internal string miUstnToolsettings
		{
			get
			{
				return mi_ustn_toolsettings;
			}
			set
			{
				mi_ustn_toolsettings = value == null ? string.Empty : value;
			}
		}
		internal string miAcadCommand
		{
			get
			{
				return mi_acad_command;
			}
			set
			{
				mi_acad_command = value == null ? string.Empty : value;
			}
		}
		internal string miAcadImageCommand
		{
			get
			{
				return mi_acad_image_command;
			}
			set
			{
				mi_acad_image_command = value == null ? string.Empty : value;
			}
		}
		internal string miImageSource
		{
			get
			{
				return mi_image_source;
			}
			set
			{
				mi_image_source = value == null ? string.Empty : value;
			}
		}
		internal string miImageName
		{
			get
			{
				return mi_image_name;
			}
			set
			{
				mi_image_name = value == null ? string.Empty : value;
			}
		}
		internal string miTooltip
		{
			get
			{
				return mi_tooltip;
			}
			set
			{
				mi_tooltip = value == null ? string.Empty : value;
			}
		}
		internal string miShortcut
		{
			get
			{
				return mi_shortcut;
			}
			set
			{
				mi_shortcut = value == null ? string.Empty : value;
			}
		}
		#endregion

		#region Member
		/// <summary>
		/// Fields start empty to match the setters' rule that stored values are never null.
		/// </summary>
		private string mi_type ="";
		private string mi_ustn_command ="";
		private string mi_ustn_image_command ="";
		private string mi_ustn_toolsettings ="";
		private string mi_acad_command ="";
		private string mi_acad_image_command ="";
		private string mi_image_source ="";
		private string mi_image_name ="";
		private string mi_tooltip ="";
		private string mi_shortcut ="";
		#endregion

		internal TreeViewNode() 
		{
			//* Default einstellungen
			this.Text = "";
			this.FormatAsMenuItem();
		}
		
		/// <summary>
		/// new int() and new bool() give 0 and false.
		/// </summary>
		internal int NodeTextX = new int();
		internal bool UseImageCommand = new bool();
		
		//* member-functions

		internal void FormatAsSeparator()
		{
			// Clearing the text is the only effect, and setting the kind back to "MenuItem" does
			// not restore the old label.
			this.Text = "";
		}
		
		internal void FormatAsMenuItem()
		{
			
		}
		
		internal void FormatAsSubMenu()
		{
			
		}
	}
}
