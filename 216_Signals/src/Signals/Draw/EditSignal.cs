/*
 * Selection tool that lets the user pick a signal element and opens the signal edit dialog for it.
 * OnPostLocate filters locate candidates to elements for which SignalItemType.GetSignal returns an
 * object. OnDataButton publishes the picked element through the static SelectedElement so
 * EditSignalForm can read it while its modal dialog is open. The property is cleared before
 * locating and again after the dialog closes, so it is non-null only while the dialog is shown.
 */
using System.Windows.Forms;
using System.Threading;

using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;

using Forms = System.Windows.Forms;

namespace Signals.Draw
{
	/// <summary>
	/// A custom tool that will allow you to select an element and modify the element.
	/// </summary>
	public class EditSignal : DgnElementSetTool
	{
		/// <summary>
		/// Shared static state read by the edit form; set only for the duration of the ShowDialog
		/// call in OnDataButton.
		/// </summary>
		public static Element SelectedElement { get; private set; }

		protected override bool DoGroups()
		{
			return false;
		}

		protected override bool NeedAcceptPoint()
		{
			return true;
		}

		protected override bool NeedPointForSelection()
		{
			return false;
		}

		public override StatusInt OnElementModify(Element element)
		{
			// Only cell headers report Success; every other element type returns Error.
			if (element.ElementType == MSElementType.CellHeader)
			{
				return StatusInt.Success;
			}
			else
			{
				return StatusInt.Error;
			}
		}

		protected override string GetToolName()
		{
			return "Select Signal";
		}

		protected override bool IsModifyOriginal()
		{
			return true;
		}

		protected override bool WantDynamics()
		{
			return false;
		}

		protected override void OnPostInstall()
		{
			BeginPickElements();
			AccuSnap.LocateEnabled = true;
			AccuSnap.SnapEnabled = true;
			base.OnPostInstall();
		}

		/// <summary>
		/// Runs for each locate candidate; a refused hit returns false with the reason filled in.
		/// </summary>
		protected override bool OnPostLocate(HitPath hitPath, out string cantAcceptReason)
		{
			cantAcceptReason = string.Empty;
			if (hitPath == null)
			{
				cantAcceptReason = "HitPath is null.";
				return false;
			}

			int numElementPaths = hitPath.Count;
			Element element = hitPath.GetCursorElement();
			if (element == null)
			{
				cantAcceptReason = "There is no element at cursor.";
				return false;
			}

			SignalItemType signalItemType = SignalItemType.GetSignal(element);
			if (signalItemType is null)
			{
				cantAcceptReason = "This is not a Signal element.";
				return false;
			}

			return true;
		}

		protected override bool OnDataButton(DgnButtonEvent ev)
		{
			// Cleared first so a failed pick leaves no stale element from an earlier click.
			SelectedElement = null;

			HitPath hitPath = DoLocate(ev, true, 0);
			if (hitPath == null)
				return false;

			Element element = hitPath.GetCursorElement();
			if (element == null)
				return false;

			SignalItemType signalItemType = SignalItemType.GetSignal(element);
			if (!signalItemType.IsValid)
				return false;

			SelectedElement = element;

			Signals.Forms.EditSignalForm form = new Signals.Forms.EditSignalForm();
			// ShowDialog blocks until the form closes, so the form works with SelectedElement
			// before it is reset below.
			form.ShowDialog();
			SelectedElement = null;

			return true;
		}

		protected override void OnRestartTool()
		{
			InstallNewInstance();
		}

		protected override bool OnResetButton(DgnButtonEvent ev)
		{
			ExitTool();
			return true;
		}

		protected override void ExitTool()
		{
			base.ExitTool();
		}

		public static void InstallNewInstance()
		{
			EditSignal tool = new EditSignal();
			tool.InstallTool();

			// Give the new thread from the tool install time to start before returning to our subcommand
			Thread.Sleep(1000);
		}
	}
}
