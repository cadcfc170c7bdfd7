/*
 * A fixed-border window names the add-in from the executing assembly. The title reads "About" plus
 * the assembly name, and a label filling the window centres that name followed by the assembly
 * version.
 */
using System.Reflection;
using System.Windows.Forms;

namespace QuataNex
{
    /// <summary>
    /// About window: the add-in's name and version.
    /// </summary>
    public class AboutBox : Form
    {
        public AboutBox()
        {
            AssemblyName name = Assembly.GetExecutingAssembly().GetName();
            Text = "About " + name.Name;
            Controls.Add(new Label { Text = name.Name + " " + name.Version, Dock = DockStyle.Fill, TextAlign = System.Drawing.ContentAlignment.MiddleCenter });
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
        }
    }
}
