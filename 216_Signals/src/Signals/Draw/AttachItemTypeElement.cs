/*
 * Interactive MicroStation tool that lets the user pick one element and attach a pay-item item
 * type to it, using values stored in the application settings. The constructor reads the
 * configured pay item type once and decides whether the target must be a linear element or a cell.
 * Each data click locates an element and rejects it if it already carries custom items or is the
 * wrong kind. Otherwise the click attaches the item type, moves the element to the configured
 * level and writes it back to the model. Reset exits the tool, and restart installs a fresh
 * instance.
 */
using System.Windows.Forms;
using System.Threading;

using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.DgnPlatformNET.DgnEC;

using Common;
using static Signals.Constants;

namespace Signals.Draw
{
	public class AttachItemTypeElement : DgnElementSetTool
	{
		/// <summary>
		/// Set once in the constructor; true means only curve-like elements are accepted, false
		/// means only cell headers.
		/// </summary>
		bool IsLinearPayItemType = false;
		/// <summary>
		/// Private so the tool is only created through InstallNewInstance, which also installs it.
		/// </summary>
		private AttachItemTypeElement()
		{
			PayItemType payItemType = (PayItemType)Properties.Settings.Default.PayItemType;
			IsLinearPayItemType = Constants.IsLinearPayItemType(payItemType);
		}
		protected override string GetToolName()
		{
			// Builds the prompt from the current PayItemType setting through
			// Constants.GetPayItemType.
			return string.Format("Select an element to attach {0}", Constants.GetPayItemType((PayItemType)Properties.Settings.Default.PayItemType));
		}

		protected override bool IsModifyOriginal()
		{
			return true;
		}
		protected override void OnPostInstall()
		{
			BeginPickElements();
			AccuSnap.LocateEnabled = true;
			AccuSnap.SnapEnabled = true;
			base.OnPostInstall();
		}

		public override StatusInt OnElementModify(Element element)
		{
			// Returns Error because all changes are made directly in OnDataButton, not through the
			// element-set modify step.
			return StatusInt.Error;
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

		private bool IsLinearElement(Element element)
		{
			// Arcs, B-spline curves, complex strings, curves, lines, line strings and multilines
			// count as linear; cells, shapes and every other type do not.
			return (element.ElementType == MSElementType.Arc ||
					element.ElementType == MSElementType.BsplineCurve ||
					element.ElementType == MSElementType.ComplexString ||
					element.ElementType == MSElementType.Curve ||
					element.ElementType == MSElementType.Line ||
					element.ElementType == MSElementType.LineString)
					|| element.ElementType == MSElementType.MultiLine;
		}

		private bool IsCellElement(Element element)
		{
			return element.ElementType == MSElementType.CellHeader;
		}

		protected override bool OnDataButton(DgnButtonEvent ev)
		{
			HitPath hitPath = DoLocate(ev, true, 1);
			if (hitPath != null)
			{
				Element element = hitPath.GetHeadElement();
				// Any custom item already on the head element blocks the attach, so this tool
				// never gives an element a second item type.
				CustomItemHost items = new CustomItemHost(element, false);
				if (items.CustomItemsCount > 0)
				{
					MessageBox.Show("The selected element already has an item type attached to it.");
					return false;
				}
				// The pay item type from settings decides the accepted kind: linear types need
				// IsLinearElement, all others need a cell header.
				if (IsLinearPayItemType && !IsLinearElement(element))
				{
					MessageBox.Show("The selected element is not a linear element.");
					return false;
				}
				else if (!IsLinearPayItemType && !IsCellElement(element))
				{
					MessageBox.Show("The selected element is not a cell element.");
					return false;
				}
				else
				{
					// The item type and level are applied to the in-memory element first, so the
					// single ReplaceInModel call writes both changes to the model.
					AttachItemType(element);
					Common.ElementUtility.SetLevel(element, Properties.Settings.Default.LevelName);
					element.ReplaceInModel(element);
					return true;
				}
			}
			return true;
		}

		public static void InstallNewInstance()
		{
			AttachItemTypeElement tool = new AttachItemTypeElement();
			tool.InstallTool();

			// Give the new thread from the tool install time to start before returning to our subcommand
			Thread.Sleep(1000);
		}

		private void AttachItemType(Element element)
		{
			// Passes every pay-item field from settings, then appends the extra pay items
			// collected in PlaceSignalForm.AdditionalSignalPayItems.
			SignalItemType signalItemType = new SignalItemType(element);
			signalItemType.Attach((PayItemType)Properties.Settings.Default.PayItemType,
									Properties.Settings.Default.Category,
									Properties.Settings.Default.Subcategory,
									Properties.Settings.Default.AlignmentName,
									Properties.Settings.Default.PayItemDescription,
									Properties.Settings.Default.PayItemId,
									Properties.Settings.Default.QuantityFactor,
									Properties.Settings.Default.ExtraLength);
			signalItemType.AppendPayItems(PlaceSignalForm.AdditionalSignalPayItems);
		}
	}
}
