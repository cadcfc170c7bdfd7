// Stand-in for DevComponents.DotNetBar.ButtonX: a button with a colour table.
namespace DevComponents.DotNetBar
{
    public class ButtonX : System.Windows.Forms.Button
    {
        public eButtonColor ColorTable { get; set; } = eButtonColor.Office2007WithBackground;
    }
}
