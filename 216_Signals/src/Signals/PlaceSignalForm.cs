/*
 * Hosts the WPF PlaceSignal control in a dockable MicroStation panel with four buttons that act on
 * choices held in the shared application settings. Place Item starts a linear, mast arm or point
 * placement tool according to the pay item type, Select Item starts the attach tool, and the
 * pattern buttons load a saved pattern into the control or gather the current settings into a new
 * one. Before a tool starts, the control's extra pay items are copied to the static
 * AdditionalSignalPayItems.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Signals.Draw;
using Bentley.MstnPlatformNET.WinForms;
using Signals.Forms;
using Bentley.ResourceManagement;
using Bentley.Windowing;

namespace Signals
{
	public class PlaceSignalForm : Adapter
	{
		
		private Forms.PlaceSignal placeSignal;
		private Panel panelButtons;
		private Button buttonPlace;
		private Button buttonSelectItem;
		private Panel panel1;
		private System.Windows.Forms.Integration.ElementHost elementHost1;
		private Button buttonFromPattern;
		private Button buttonSavePattern;
		private WindowContent windowcontent { get; set; }

		/// <summary>
		/// Static, so it outlives the form instance; it is replaced, not appended to, each time
		/// SetAdditionalSignalPayItems runs.
		/// </summary>
		public static List<SignalPayItem> AdditionalSignalPayItems { get; private set; } = new List<SignalPayItem>();

		private System.ComponentModel.IContainer components = null;
		
		/// <summary>
		/// Docks the panel to the left before InitializeComponent builds the controls; the WPF
		/// control is attached to elementHost1 only afterwards, since the host does not exist
		/// earlier.
		/// </summary>
		public PlaceSignalForm()
		{
			this.Name = "Signals";
			this.Text = String.Format("{0} - {1}", base.ProductName, base.ProductVersion);

			AttachAsTopLevelForm(Program.App, true);
			NETDockable = true;
			var dockableWindowManager = Bentley.Windowing.WindowManager.GetForMicroStation();
			windowcontent = dockableWindowManager.DockPanel(this, Name, this.Text, DockLocation.Left);
			AutoOpen = false;
			InitializeComponent();
			this.SuspendLayout();
			this.placeSignal = new Signals.Forms.PlaceSignal();
			elementHost1.Child = placeSignal;
			elementHost1.Visible = true;
			this.ResumeLayout(false);
			this.PerformLayout();

			// Clears the chosen pay item type and cell name, so a cell placement is refused until
			// a cell is picked again.
			Properties.Settings.Default.PayItemType = -1;
			Properties.Settings.Default.CellName = "";
		}

		/// <summary>
		/// Resets the hosted control only when it is a PlaceSignal; any other child is ignored.
		/// </summary>
		private void Reset(System.Windows.UIElement uIElement)
		{
			Signals.Forms.PlaceSignal p = uIElement as Signals.Forms.PlaceSignal;
			if (p != null)
				p.Reset();
		}

		public void Reset()
		{
			Reset(elementHost1.Child);
		}

		private void SetAdditionalSignalPayItems()
		{
			AdditionalSignalPayItems = placeSignal.AdditionalSignalPayItems;
		}

		private void buttonSelectItem_Click(object sender, EventArgs e)
		{
			int payItemType = Properties.Settings.Default.PayItemType;
			string payItemId = Properties.Settings.Default.PayItemId;
			// When this check finds a missing value, a critical message box is shown and no tool
			// starts.
			if (string.IsNullOrEmpty(payItemType.ToString()) || string.IsNullOrEmpty(payItemId.ToString()))
			{
				Bentley.DgnPlatformNET.NotificationManager.OpenMessageBox((Bentley.DgnPlatformNET.NotificationManager.MessageBoxType)(-97), "Please Fill Out Missing Attributes For Signal Design", Bentley.DgnPlatformNET.NotificationManager.MessageBoxIconType.Critical);
			}
			else
			{
				SetAdditionalSignalPayItems();
				AttachItemTypeElement.InstallNewInstance();
			}
		}

		private void buttonPlace_Click(object sender, EventArgs e)
		{
			// Cell-based pay item types need a cell name before placement; other types skip this
			// check.
			if (Constants.IsCellPayItemType(placeSignal.PayItemType))
			{
				if (string.IsNullOrEmpty(Properties.Settings.Default.CellName))
				{
					Bentley.DgnPlatformNET.NotificationManager.OpenMessageBox((Bentley.DgnPlatformNET.NotificationManager.MessageBoxType)(-97), "CellName undefined", Bentley.DgnPlatformNET.NotificationManager.MessageBoxIconType.Critical);
					return;
				}
			}
			// Copied before any tool starts, so the static list matches the control at placement
			// time.
			SetAdditionalSignalPayItems();

			// The stored setting, not placeSignal.PayItemType, picks the tool: linear types first,
			// then mast arms, then the point placement tool for everything else.
			PayItemType t = (PayItemType)Properties.Settings.Default.PayItemType;
			if (Constants.IsLinearPayItemType(t))
			{
				PlaceLinearElement.InstallNewInstance();
			}
			else if (t == PayItemType.MastArms)
			{
				PlaceMastArmAssembly.InstallNewInstance();
			}
			else
			{
				Draw.PlaceSignal aTool = new Draw.PlaceSignal();
				Program.Microstation.CommandState.StartPrimitive(aTool, false);
			}
		}

		private void buttonFromPattern_Click(object sender, EventArgs e)
		{
			// Cleared first, so a name left by an earlier run cannot be loaded again.
			Properties.Settings.Default.PatternName = string.Empty;
			using (SelectSignalPatternForm form = new SelectSignalPatternForm())
			{
				if (form.ShowDialog(this) == DialogResult.OK)
				{
					if (string.IsNullOrEmpty(Properties.Settings.Default.PatternName))
						return;

					// An unknown name gives null and leaves the control unchanged.
					var pattern = SignalPatternDatabase.Instance.GetPattern(Properties.Settings.Default.PatternName);
					if (pattern == null)
						return;
					placeSignal.Initialize(pattern);
				}
			}
		}

		private void PlaceSignalForm_FormClosed(object sender, FormClosedEventArgs e)
		{
		}

		private void buttonSavePattern_Click(object sender, EventArgs e)
		{
			// The first pay item comes from the main settings, and the additional items follow in
			// that order.
			List<SignalPayItem> lst = new List<SignalPayItem>();
			lst.Add(new SignalPayItem()
			{
				QuantityFactor = Properties.Settings.Default.QuantityFactor,
				PayItemNumber = Properties.Settings.Default.PayItemId,
				PayItemDescription = Properties.Settings.Default.PayItemDescription,
				ExtraLength = Properties.Settings.Default.ExtraLength
			});

			foreach (SignalPayItem payItem in AdditionalSignalPayItems)
			{
				lst.Add(payItem);
			}

			SignalTemporaryProperties tmpProperties = new SignalTemporaryProperties()
			{
				PayItemType = (PayItemType)Properties.Settings.Default.PayItemType,
				Category = Properties.Settings.Default.Category,
				SubCategory = Properties.Settings.Default.Subcategory,
				AlignmentName = Properties.Settings.Default.AlignmentName,
				PayItemDescription = Properties.Settings.Default.PayItemDescription,
				PayItemNumber = Properties.Settings.Default.PayItemId,
				QuantityFactor = Properties.Settings.Default.QuantityFactor,
				ExtraLength = Properties.Settings.Default.ExtraLength,
				CellName = Properties.Settings.Default.CellName,
				RotationAngle = Properties.Settings.Default.RotationAngle,
				PayItems = lst,
				AssemblyName = string.Empty,
				ConstructionRemarks = string.Empty,
				DesignNotes = string.Empty
			};

			// An invalid property set stops here without opening the save dialog.
			if (!tmpProperties.IsValid())
				return;

			SaveSignalPatternForm form = new SaveSignalPatternForm(SignalItemType.CreateTemporary(tmpProperties));
			form.StartPosition = FormStartPosition.CenterParent;
			if (System.Windows.Forms.DialogResult.OK == form.ShowDialog())
			{
			}
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			this.panel1 = new System.Windows.Forms.Panel();
			this.elementHost1 = new System.Windows.Forms.Integration.ElementHost();
			this.panelButtons = new System.Windows.Forms.Panel();
			this.buttonFromPattern = new System.Windows.Forms.Button();
			this.buttonSavePattern = new System.Windows.Forms.Button();
			this.buttonPlace = new System.Windows.Forms.Button();
			this.buttonSelectItem = new System.Windows.Forms.Button();
			this.panel1.SuspendLayout();
			this.panelButtons.SuspendLayout();
			this.SuspendLayout();
			// 
			// panel1
			// 
			this.panel1.Controls.Add(this.elementHost1);
			this.panel1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.panel1.Location = new System.Drawing.Point(0, 0);
			this.panel1.Margin = new System.Windows.Forms.Padding(2);
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(520, 342);
			this.panel1.TabIndex = 5;
			// 
			// elementHost1
			// 
			this.elementHost1.AutoSize = true;
			this.elementHost1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.elementHost1.Location = new System.Drawing.Point(0, 0);
			this.elementHost1.Margin = new System.Windows.Forms.Padding(2);
			this.elementHost1.Name = "elementHost1";
			this.elementHost1.Size = new System.Drawing.Size(520, 342);
			this.elementHost1.TabIndex = 0;
			this.elementHost1.Text = "elementHostControllersAndCabinets";
			this.elementHost1.Child = null;
			// 
			// panelButtons
			// 
			this.panelButtons.Controls.Add(this.buttonFromPattern);
			this.panelButtons.Controls.Add(this.buttonSavePattern);
			this.panelButtons.Controls.Add(this.buttonPlace);
			this.panelButtons.Controls.Add(this.buttonSelectItem);
			this.panelButtons.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.panelButtons.Location = new System.Drawing.Point(0, 342);
			this.panelButtons.Margin = new System.Windows.Forms.Padding(2);
			this.panelButtons.Name = "panelButtons";
			this.panelButtons.Size = new System.Drawing.Size(520, 34);
			this.panelButtons.TabIndex = 4;
			// 
			// buttonFromPattern
			// 
			this.buttonFromPattern.Dock = System.Windows.Forms.DockStyle.Right;
			this.buttonFromPattern.Location = new System.Drawing.Point(192, 0);
			this.buttonFromPattern.Margin = new System.Windows.Forms.Padding(2);
			this.buttonFromPattern.Name = "buttonFromPattern";
			this.buttonFromPattern.Size = new System.Drawing.Size(82, 34);
			this.buttonFromPattern.TabIndex = 5;
			this.buttonFromPattern.Text = "Open Pattern";
			this.buttonFromPattern.UseVisualStyleBackColor = true;
			this.buttonFromPattern.Click += new System.EventHandler(this.buttonFromPattern_Click);
			// 
			// buttonSavePattern
			// 
			this.buttonSavePattern.Dock = System.Windows.Forms.DockStyle.Right;
			this.buttonSavePattern.Location = new System.Drawing.Point(274, 0);
			this.buttonSavePattern.Margin = new System.Windows.Forms.Padding(2);
			this.buttonSavePattern.Name = "buttonSavePattern";
			this.buttonSavePattern.Size = new System.Drawing.Size(82, 34);
			this.buttonSavePattern.TabIndex = 9;
			this.buttonSavePattern.Text = "Save Pattern";
			this.buttonSavePattern.UseVisualStyleBackColor = true;
			this.buttonSavePattern.Click += new System.EventHandler(this.buttonSavePattern_Click);
			// 
			// buttonPlace
			// 
			this.buttonPlace.Dock = System.Windows.Forms.DockStyle.Right;
			this.buttonPlace.Location = new System.Drawing.Point(356, 0);
			this.buttonPlace.Margin = new System.Windows.Forms.Padding(2);
			this.buttonPlace.Name = "buttonPlace";
			this.buttonPlace.Size = new System.Drawing.Size(82, 34);
			this.buttonPlace.TabIndex = 7;
			this.buttonPlace.Text = "Place Item";
			this.buttonPlace.UseVisualStyleBackColor = true;
			this.buttonPlace.Click += new System.EventHandler(this.buttonPlace_Click);
			// 
			// buttonSelectItem
			// 
			this.buttonSelectItem.Dock = System.Windows.Forms.DockStyle.Right;
			this.buttonSelectItem.Location = new System.Drawing.Point(438, 0);
			this.buttonSelectItem.Margin = new System.Windows.Forms.Padding(2);
			this.buttonSelectItem.Name = "buttonSelectItem";
			this.buttonSelectItem.Size = new System.Drawing.Size(82, 34);
			this.buttonSelectItem.TabIndex = 8;
			this.buttonSelectItem.Text = "Select Item";
			this.buttonSelectItem.UseVisualStyleBackColor = true;
			this.buttonSelectItem.Click += new System.EventHandler(this.buttonSelectItem_Click);
			// 
			// PlaceSignalForm
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(520, 376);
			this.Controls.Add(this.panel1);
			this.Controls.Add(this.panelButtons);
			this.Margin = new System.Windows.Forms.Padding(2);
			this.Name = "PlaceSignalForm";
			this.Text = "Signals";
			this.TopMost = true;
			this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.PlaceSignalForm_FormClosed);
			this.panel1.ResumeLayout(false);
			this.panel1.PerformLayout();
			this.panelButtons.ResumeLayout(false);
			this.ResumeLayout(false);

		}
	}
}
