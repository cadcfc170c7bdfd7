// The Labels tab of the sign panel (MainForm hosts it), in its plainest working
// form: the label tools the add-in holds, one button each: Place Label Panel (PlaceLabelPanel) and Post Count Label
// (DrawPostCountLabelLocate: pick a post, then place the count label).
using System.Windows;
using System.Windows.Controls;
using BraviLia;
using static Bentley.Interop.MicroStationDGN.CommandStateLocate;

namespace APP.PeltelinSigns.Forms
{
    public class ToolboxLabel : UserControl
    {
        public ToolboxLabel()
        {
            var panel = new StackPanel { Margin = new Thickness(4) };
            panel.Children.Add(MakeButton("Place Label Panel", (s, e) => PlaceLabelPanel_Click()));
            panel.Children.Add(MakeButton("Post Count Label", (s, e) => PostCountLabel_Click()));
            Content = panel;
        }

        internal static Button MakeButton(string text, RoutedEventHandler click)
        {
            var button = new Button { Content = text, Margin = new Thickness(2) };
            button.Click += click;
            return button;
        }

        public void PlaceLabelPanel_Click()
        {
            PlaceLabelPanel.InstallNewInstance();
        }

        public void PostCountLabel_Click()
        {
            SignsApp.microstation.CommandState.StartLocate(new DrawPostCountLabelLocate());
        }
    }
}
