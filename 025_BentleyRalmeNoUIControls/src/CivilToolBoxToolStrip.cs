/*
 * Chooses how a toolbox tool strip is drawn based on whether visual styles are enabled. Without
 * visual styles it uses a shared system renderer that skips the border. The renderer is set during
 * default-property setup and reset after each 0x31a message.
 */
using Bentley.UI.Controls.WinForms;
using System.Windows.Forms;

namespace Bentley.RalmeNo.UI.Controls
{
    public class CivilToolBoxToolStrip : ToolBoxToolStrip
    {
        private class CivilToolStripRenderer : ToolStripSystemRenderer
        {
            private static CivilToolStripRenderer s_sharedInstance;
            /// <summary>
            /// Left empty so the strip is drawn without a border.
            /// </summary>
            protected override void OnRenderToolStripBorder(ToolStripRenderEventArgs e) { }
            public CivilToolStripRenderer() : base() { }

            public static CivilToolStripRenderer SharedInstance
            {
                get
                {
                    // Created on first access and then reused by every strip.
                    if (s_sharedInstance == null)
                    {
                        s_sharedInstance = new CivilToolStripRenderer();
                    }

                    return s_sharedInstance;
                }
            }
        } 
        protected override void WndProc(ref Message m)
        {
            // The base handler runs first, and the renderer is replaced afterwards.
            base.WndProc(ref m);
            if (m.Msg == 0x31a)
            {
                if (!ToolStripManager.VisualStylesEnabled)
                {

                    this.Renderer = CivilToolStripRenderer.SharedInstance;
                }
                else
                {
                    this.Renderer = Bentley.UI.Drawing.BentleyToolStripProfessionalRenderer.SharedInstance;
                }

            }

        }
        protected override void SetDefaultPropertyValues()
        {
            base.SetDefaultPropertyValues();

            // With visual styles on, the base default renderer stays in place until a 0x31a
            // message arrives.
            if (!ToolStripManager.VisualStylesEnabled)
            {
                this.Renderer = CivilToolStripRenderer.SharedInstance;
            }
        }
    }
}
