// Stand-in for the host's colour picker control (Bentley.MstnPlatformNET.WinForms.Controls.ColorControl). Laid out as
// the host's: Controls[0] a tab control (page 0 "Index": the index text box, then the 256-colour palette as buttons in
// index order; pages 1 and 2 the true-colour and colour-book pages, empty here), Controls[1] the swatch, Controls[2] OK,
// Controls[3] Cancel. Clicking a palette button makes that index the SelectedColor and calls the user's Finished(true).
using System;
using System.Windows.Forms;
using Bentley.DgnPlatformNET;
using Bentley.UI.Controls.WinForms;

namespace Bentley.MstnPlatformNET.WinForms.Controls
{
    public class ColorControl : UserControl
    {
        private readonly DgnModel model;
        private readonly IColorControlUser user;

        public ColorControl(DgnModel model, ElementColor color, IColorControlUser user)
        {
            this.model = model;
            this.user = user;
            SelectedColor = color;
            Size = new System.Drawing.Size(360, 330);

            TabControl tabs = new TabControl { Location = new System.Drawing.Point(4, 4), Size = new System.Drawing.Size(350, 250) };
            TabPage index = new TabPage("Index");
            index.Controls.Add(new TextBox { Location = new System.Drawing.Point(4, 4), Width = 60 });
            Panel palette = new Panel { Location = new System.Drawing.Point(4, 30), Size = new System.Drawing.Size(336, 192) };
            for (uint i = 0; i < 256; i++)
            {
                ElementColor c = new ElementColor(i, model);
                Button cell = new Button
                {
                    Location = new System.Drawing.Point((int)(i % 32) * 10, (int)(i / 32) * 10),
                    Size = new System.Drawing.Size(10, 10),
                    FlatStyle = FlatStyle.Flat,
                    BackColor = System.Drawing.Color.FromArgb(c.Red, c.Green, c.Blue),
                    Tag = i,
                };
                cell.Click += Cell_Click;
                palette.Controls.Add(cell);
            }
            index.Controls.Add(palette);
            tabs.Controls.Add(index);
            tabs.Controls.Add(new TabPage("True Color"));
            tabs.Controls.Add(new TabPage("Color Book"));
            Controls.Add(tabs);
            Controls.Add(new ColorDisplay { Location = new System.Drawing.Point(4, 260), Size = new System.Drawing.Size(60, 30) });
            Controls.Add(new Button { Text = "OK", Location = new System.Drawing.Point(200, 270) });
            Controls.Add(new Button { Text = "Cancel", Location = new System.Drawing.Point(280, 270) });
        }

        public ElementColor SelectedColor { get; private set; }

        private void Cell_Click(object sender, EventArgs e)
        {
            SelectedColor = new ElementColor((uint)((Control)sender).Tag, model);
            user.Finished(true);
        }
    }
}
