// The Tools tab of the sign panel (MainForm hosts it), in its plainest working
// form: the other tools the add-in holds, one button each: Copy Assembly (CopyAssemblyTool), Remove Alignment Name
// (RemoveAlignmentName: pick an element) and Update Item Types (ItemTypeUpdater on the panels and posts).
using System.Windows;
using System.Windows.Controls;
using BraviLia;
using static Bentley.Interop.MicroStationDGN.CommandStateLocate;

namespace APP.PeltelinSigns.Forms
{
    public class ToolboxOther : UserControl
    {
        public ToolboxOther()
        {
            var panel = new StackPanel { Margin = new Thickness(4) };
            panel.Children.Add(ToolboxLabel.MakeButton("Copy Assembly", (s, e) => CopyAssembly_Click()));
            panel.Children.Add(ToolboxLabel.MakeButton("Remove Alignment Name", (s, e) => RemoveAlignmentName_Click()));
            panel.Children.Add(ToolboxLabel.MakeButton("Update Item Types", (s, e) => UpdateItemTypes_Click()));
            Content = panel;
        }

        public void CopyAssembly_Click()
        {
            CopyAssemblyTool.InstallNewInstance();
        }

        public void RemoveAlignmentName_Click()
        {
            SignsApp.microstation.CommandState.StartLocate(new RemoveAlignmentName());
        }

        public void UpdateItemTypes_Click()
        {
            new ItemTypeUpdater().UpdatePanelAndPostAttributes();
        }
    }
}
