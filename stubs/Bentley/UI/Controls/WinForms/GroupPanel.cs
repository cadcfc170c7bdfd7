// Stand-in for the host's grouped property panel (Bentley.UI.Controls.WinForms.GroupPanel): a panel whose layout is
// one of its presets; a titled header (a click expands or collapses it unless it is fixed) above a content panel that
// is shown only while the group is expanded or fixed.
using System.Windows.Forms;

namespace Bentley.UI.Controls.WinForms
{
    public class GroupPanel : UserControl
    {
        public enum GroupLayoutPreset
        {
            OneColumn,
            TwoColumn,
            ThreeColumnShowEmptyStringListEditor,
        }

        private readonly Label header = new Label();
        private readonly Panel contentPanel = new Panel();
        private GroupDisplayState displayState = GroupDisplayState.Expanded;

        public GroupPanel()
        {
            header.Dock = DockStyle.Top;
            header.Height = 20;
            header.Click += (s, e) =>
            {
                if (displayState != GroupDisplayState.Fixed)
                    DisplayState = displayState == GroupDisplayState.Expanded ? GroupDisplayState.Collapsed : GroupDisplayState.Expanded;
            };
            contentPanel.Dock = DockStyle.Fill;
            Controls.Add(contentPanel);
            Controls.Add(header);
        }

        public GroupLayoutPreset LayoutPreset { get; set; }

        public string Title
        {
            get { return header.Text; }
            set { header.Text = value; }
        }

        public Control Header
        {
            get { return header; }
        }

        public Panel ContentPanel
        {
            get { return contentPanel; }
        }

        public GroupDisplayState DisplayState
        {
            get { return displayState; }
            set
            {
                displayState = value;
                contentPanel.Visible = value != GroupDisplayState.Collapsed;
                header.Visible = value != GroupDisplayState.Fixed;
            }
        }
    }
}
