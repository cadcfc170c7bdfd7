// Stand-in for Autodesk.AutoCAD.Windows.PaletteSet: a dockable host window holding a plug-in's controls. The
// stand-in shows it as a modeless form titled with the set's name: one page fills it, several are tabs.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace Autodesk.AutoCAD.Windows
{
    public class PaletteSet : Window
    {
        private readonly List<(Palette palette, Control control)> pages = new List<(Palette, Control)>();
        private Form window;

        public PaletteSet(string name) : this(name, null, Guid.Empty) { }
        public PaletteSet(string name, Guid toolId) : this(name, null, toolId) { }
        public PaletteSet(string name, string cmd, Guid toolId) { Name = name; Command = cmd; Id = toolId; }

        public string Name { get; set; }
        public string Command { get; }
        public Guid Id { get; }
        public PaletteSetStyles Style { get; set; }
        public Icon Icon { get; set; }
        public Size Size { get; set; } = new Size(300, 400);
        public Point Location { get; set; }
        public Size MinimumSize { get; set; }
        public int Count => pages.Count;
        /// <summary>The stand-in shows the set floating.</summary>
        public DockSides Dock { get; set; } = DockSides.None;
        public bool KeepFocus { get; set; }
        public PaletteSetTitleBarLocation TitleBarLocation { get; set; } = PaletteSetTitleBarLocation.Left;
        public bool RolledUp { get; set; }
        public Palette this[int index] => pages[index].palette;

        /// <summary>The window the set is shown in while visible (stand-in only; null when hidden).</summary>
        public Form Window => window != null && !window.IsDisposed ? window : null;

        public event EventHandler<PaletteSetStateEventArgs> StateChanged;
        public event EventHandler<PaletteSetMoveEventArgs> PaletteSetMoved;
        public event EventHandler<PaletteSetFocusedEventArgs> Focused;

        public Palette Add(string name, Control control)
        {
            var p = new Palette(this, name);
            pages.Add((p, control));
            return p;
        }

        /// <summary>Adds a WPF page; the stand-in has no WPF renderer, so its page is an empty panel.</summary>
        public Palette AddVisual(string name, System.Windows.Media.Visual visual) => Add(name, new Panel());

        public override bool Visible
        {
            get => Window != null && Window.Visible;
            set
            {
                if (value)
                {
                    if (Window == null) window = Build();
                    window.Show();
                    StateChanged?.Invoke(this, new PaletteSetStateEventArgs(StateEventIndex.Show));
                }
                else if (Window != null)
                {
                    Window.Hide();
                    StateChanged?.Invoke(this, new PaletteSetStateEventArgs(StateEventIndex.Hide));
                }
            }
        }

        /// <summary>Moves the set (its window, while shown) to the screen point.</summary>
        public void SetLocation(Point pt)
        {
            Location = pt;
            if (Window != null) Window.Location = pt;
        }

        /// <summary>Closes the set's window and its pages.</summary>
        public void Dispose()
        {
            if (window != null && !window.IsDisposed) window.Dispose();
            window = null;
        }

        /// <summary>Shows the page at the index (the tab of a set of several).</summary>
        public void Activate(int index)
        {
            if (index < 0 || index >= pages.Count) throw new ArgumentOutOfRangeException(nameof(index));
            ActivePage = index;
            if (Window?.Controls.Count > 0 && Window.Controls[0] is TabControl tabs) tabs.SelectedIndex = index;
        }

        /// <summary>The index of the page shown.</summary>
        public int ActivePage { get; private set; }

        private Form Build()
        {
            var f = new Form { Text = Name, Size = Size, Icon = Icon, ShowIcon = Icon != null, FormBorderStyle = FormBorderStyle.SizableToolWindow };
            if (pages.Count == 1)
            {
                pages[0].control.Dock = DockStyle.Fill;
                f.Controls.Add(pages[0].control);
            }
            else
            {
                var tabs = new TabControl { Dock = DockStyle.Fill };
                foreach (var (palette, control) in pages)
                {
                    var page = new TabPage(palette.Name);
                    control.Dock = DockStyle.Fill;
                    page.Controls.Add(control);
                    tabs.TabPages.Add(page);
                }
                f.Controls.Add(tabs);
                tabs.SelectedIndex = ActivePage;
            }
            f.Activated += (s, e) => Focused?.Invoke(this, new PaletteSetFocusedEventArgs());
            f.Move += (s, e) => PaletteSetMoved?.Invoke(this, new PaletteSetMoveEventArgs(f.Left, f.Top));
            // Closing hides the set, as the host's close button does.
            f.FormClosing += (s, e) => { if (e.CloseReason == CloseReason.UserClosing) { e.Cancel = true; f.Hide(); } };
            return f;
        }
    }
}
