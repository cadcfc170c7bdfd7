/*
 * Shows an XML-described list as a single-selection details ListView and turns a click or Enter on
 * a row into an application keyin. LoadList adds a hidden zero-width first column and then one
 * column per /List/Columns/Column. It then adds one row per /List/ListItems/ListItem, taking each
 * cell from the attribute named by its column and keeping the row's command attribute in Tag.
 * LaunchCommand later reads that Tag, resolves it through App, sends it, and counts the click
 * under the list name that LoadList stored. Left and Right arrows switch tabs through App.TabList.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Xml;

using BRIVABEX.Helpers;
namespace APP.Bradelio.TabList
{
	internal class TabListControl : System.Windows.Forms.UserControl
	{
		private Application App;
		private System.Windows.Forms.ListView listView1;
		private System.ComponentModel.Container components = null;
		/// <summary>
		/// Set only by LoadList and passed to UpdateClickCount, so it stays empty if a command is
		/// launched before a list is loaded.
		/// </summary>
		private string ListName = "";
	
		internal TabListControl(Application app)
		{
			App = app;
			InitializeComponent();
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if( components != null )
					components.Dispose();
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		private void InitializeComponent()
		{
            this.listView1 = new System.Windows.Forms.ListView();
            this.SuspendLayout();
            // 
            // listView1
            // 
            this.listView1.Activation = System.Windows.Forms.ItemActivation.OneClick;
            this.listView1.AllowColumnReorder = true;
            this.listView1.Cursor = System.Windows.Forms.Cursors.Arrow;
            this.listView1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.listView1.FullRowSelect = true;
            this.listView1.GridLines = true;
            this.listView1.HideSelection = false;
            this.listView1.Location = new System.Drawing.Point(0, 0);
            this.listView1.MultiSelect = false;
            this.listView1.Name = "listView1";
            this.listView1.Size = new System.Drawing.Size(408, 344);
            this.listView1.Sorting = System.Windows.Forms.SortOrder.Ascending;
            this.listView1.TabIndex = 0;
            this.listView1.View = System.Windows.Forms.View.Details;
            this.listView1.KeyDown += new System.Windows.Forms.KeyEventHandler(this.listView1_KeyDown);
            this.listView1.Click += new System.EventHandler(this.listView1_Click);
            this.listView1.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.listView1_ColumnClick);
            this.listView1.MouseMove += new System.Windows.Forms.MouseEventHandler(this.listView1_MouseMove);
            // 
            // ListControl
            // 
            this.Controls.Add(this.listView1);
            this.Name = "ListControl";
            this.Size = new System.Drawing.Size(408, 344);
            this.ResumeLayout(false);
        }
		#endregion

		private void listView1_ColumnClick(object sender, System.Windows.Forms.ColumnClickEventArgs e)
		{	
			// The clicked column is not used; each header click only flips the direction of the
			// whole list.
			if (this.listView1.Sorting == SortOrder.Ascending)
			{
				this.listView1.Sorting = SortOrder.Descending;
			}
			else
			{
				this.listView1.Sorting = SortOrder.Ascending;
			}
		}
					
		internal void LoadList(string listName, XmlDocument xmldoc)
		{
			this.ListName = listName;

			// The zero-width id column takes the item text, so the XML columns start at sub-item
			// index 1.
			this.listView1.Columns.Add("id", 0, HorizontalAlignment.Left);

            XmlNodeList columnNodes = xmldoc.SelectNodes("/List/Columns/Column");

			string[] columns = new string[columnNodes.Count];
				
			int index = 0;
				
			foreach (XmlNode n in columnNodes)
			{
                string column_name = XmlHelper.GetAttributeValue(n, "name");
                string column_display = XmlHelper.GetAttributeValue(n, "display");
                // int.Parse throws when width is not an integer, and nothing in this method
                // catches it, so the load stops at that column.
                int column_width = int.Parse(XmlHelper.GetAttributeValue(n, "width"));

				this.listView1.Columns.Add(column_display, column_width, HorizontalAlignment.Left);

				columns[index] = column_name;
				index++;
			}

            foreach (XmlNode n in xmldoc.SelectNodes("/List/ListItems/ListItem"))
			{
				// One extra slot for the hidden first column; for columns named "name" and "size",
				// sa becomes the empty string, then the row's name attribute, then its size
				// attribute.
				string[] sa = new string[columns.Length + 1];
				sa[0] = "";

				int index2 = 1;
				
				foreach (string column in columns)
				{
                    string cell_value = XmlHelper.GetAttributeValue(n, column);
					sa[index2] = cell_value;
					index2++;
				}

				ListViewItem item = new ListViewItem(sa);

				string command = XmlHelper.GetAttributeValue(n, "command");
				item.Tag = command;

				string bold = XmlHelper.GetAttributeValue(n, "bold").Trim().ToUpper();
				bool iBold = false;
				// Any value except FALSE, 0 or empty turns bold on, so "yes" and "true" both give
				// a bold row.
				if (bold != "FALSE" && bold != "" && bold != "0")
				{
					iBold = true;
				}

                string back_color = XmlHelper.GetAttributeValue(n, "back_color").Trim();
				if (back_color.Length > 0)
				{
					try
					{
						// A comma means an R,G,B triple: "255,200" gives (255,200,0) because
						// missing or unparsable parts stay 0. Without a comma, the text is looked
						// up as a color name. Color.FromArgb throws for parts outside 0-255, and
						// the empty catch then leaves the default color.
						if (back_color.IndexOf(",") >= 0)
						{
							string[] ss = back_color.Split(new char[] { ',' });
							int red = 0;
							if (ss.Length >= 1) int.TryParse(ss[0], out red);
							int green = 0;
							if (ss.Length >= 2) int.TryParse(ss[1], out green);
							int blue = 0;
							if (ss.Length >= 3) int.TryParse(ss[2], out blue);

							if (back_color != "")
							{
								item.BackColor = Color.FromArgb(red, green, blue);
							}
						}
						else
						{
							item.BackColor = Color.FromName(back_color);
						}
					}
					catch {}
				}
					
                string fore_color = XmlHelper.GetAttributeValue(n, "fore_color").Trim();
				if (fore_color.Length > 0)
				{
					try
					{
						if (fore_color.IndexOf(",") >= 0)
						{
							string[] ss = fore_color.Split(new char[] { ',' });
							int red = 0;
							if (ss.Length >= 1) int.TryParse(ss[0], out red);
							int green = 0;
							if (ss.Length >= 2) int.TryParse(ss[1], out green);
							int blue = 0;
							if (ss.Length >= 3) int.TryParse(ss[2], out blue);


							if (fore_color != "")
							{
								item.ForeColor = Color.FromArgb(red, green, blue);
							}
						}
						else
						{
							item.ForeColor = Color.FromName(fore_color);
						}
					}
					catch {}
				}

				if (iBold)
				{
					item.Font = new Font(item.Font, FontStyle.Bold);
				}
			
				this.listView1.Items.Add(item);
			}
		}

		private void listView1_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			try
			{
				ListViewItem item = this.listView1.GetItemAt(e.X, e.Y);
				if (item != null)
				{
					this.listView1.Cursor = Cursors.Hand;
					// Focusing the item under the pointer gives hover feedback; it does not change
					// the selection that LaunchCommand reads.
					item.Focused = true;
				}
				else
				{
					this.listView1.Cursor = Cursors.Default;
				}
			}
			catch {}
		}

		private void listView1_KeyDown(object sender, KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Left)
			{
				App.TabList.PreviousTab();
				// Marking the key handled keeps the ListView from also acting on the arrow key.
				e.Handled = true;
			}
			else if (e.KeyCode == Keys.Right)
			{
				App.TabList.NextTab();
				e.Handled = true;
			}
			else if (e.KeyCode == Keys.Enter)
			{
				LaunchCommand();
			}
		}

		private void listView1_Click(object sender, System.EventArgs e)
		{
			LaunchCommand();
		}

		/// <summary>
		/// Does nothing when no item is selected.
		/// </summary>
		private void LaunchCommand()
		{
			if (this.listView1.SelectedItems.Count == 0)
				return;
            App.TabList.IssuedCommand = true;
			// Tag holds the command attribute stored by LoadList.
			string s = this.listView1.SelectedItems[0].Tag.ToString();

            string command = App.GetCommandFromDualCommandString(s);

			App.SendAppKeyin(command);
			App.UpdateClickCount("TAB", ListName);
		}
	}
}
