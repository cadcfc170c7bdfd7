using Autodesk.AutoCAD.Runtime;

[assembly: CommandClass(typeof(TRNSport_AutoCAD.Commands))]

namespace TRNSport_AutoCAD
{
	/// <summary>
	/// The AutoCAD side's start: the command shows the summary form beside the drawing.
	/// </summary>
	public class Commands
	{
		[CommandMethod("TRNSPORT")]
		public void ShowMainForm()
		{
			MainForm form = new MainForm();
			Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(form);
		}
	}
}
