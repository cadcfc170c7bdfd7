using System.Drawing;
using System.Windows.Forms;

namespace Bentley.RalmeNo.UI.Controls
{
    /// <summary>
    /// A drop-down that shows one control (a type editor's drop-down content). A resizable popup can be made larger by
    /// its lower right corner (the grip); it closes when it loses focus, as a drop-down does.
    /// </summary>
    public class Popup : ToolStripDropDown
    {
        private readonly Control m_content;
        private readonly ToolStripControlHost m_host;

        public Popup(Control content)
        {
            m_content = content;
            m_host = new ToolStripControlHost(content);
            m_host.Margin = Padding.Empty;
            m_host.Padding = Padding.Empty;
            m_host.AutoSize = false;
            m_host.Size = content.Size;
            Padding = Padding.Empty;
            Margin = Padding.Empty;
            AutoSize = false;
            Items.Add(m_host);
            Size = content.Size;
        }

        /// <summary>The control the popup shows.</summary>
        public Control Content
        {
            get { return m_content; }
        }

        /// <summary>Whether the popup can be resized by its grip.</summary>
        public bool Resizable { get; set; }

        protected override void OnSizeChanged(System.EventArgs e)
        {
            base.OnSizeChanged(e);
            if (m_host != null)
                m_host.Size = new Size(Width - Padding.Horizontal, Height - Padding.Vertical);
        }
    }
}
