/*
 * Shows a compact strip of one to three small image buttons, chosen by a style setting, and
 * reports which button was clicked through one ButtonClick event. Three child buttons are always
 * present. SetButtonImages gives each used child an image and a tag taken from ButtonFunction and
 * records how many are in use. ResizeControl then shows that many children and lays them out,
 * which also sets the control's size. A click on any child, or PerformClick from a form's Enter
 * key handling, is turned back into a ButtonFunction and raised to subscribers.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using Bentley.RalmeNo.UI.Controls;

namespace Bentley.RalmeNo.UI.Controls
	{
	/// <summary>
	/// NavigationButton
	/// </summary>

	[ToolboxItem(true)]
	[ToolboxBitmap(typeof(NavigationButton), "NavigationButton.NavigationButton.ico")]
	[DefaultEvent("ButtonClick")]
	[DefaultProperty("ButtonStyle")]
	[Designer(typeof(NavigationButtonDesigner))]
	public class NavigationButton : System.Windows.Forms.UserControl, IButtonControl
		{
		#region members
		// ==========================================================================================
		private	System.Resources.ResourceManager	m_resManager		= new System.Resources.ResourceManager(typeof(NavigationButton));
		/// <summary>
		/// Layout direction read by ResizeControl: vertical stacks the children downward,
		/// horizontal places them left to right.
		/// </summary>
		private	ButtonOrientation					m_buttonOrientation	= ButtonOrientation.ButtonVertical;
		private	ButtonStyle							m_buttonStyle		= ButtonStyle.ButtonOkCancel;
		/// <summary>
		/// Function reported by PerformClick; ValidateDefaultAction keeps it among the functions
		/// shown by the current style.
		/// </summary>
		private	ButtonFunction						m_buttonDefault		= ButtonFunction.ButtonOk;
		/// <summary>
		/// Count of visible children (1 to 3), set by SetButtonImages and read by ResizeControl and
		/// DrawButtonImages.
		/// </summary>
		private	int									m_numberButtons		= 2;
		// ==========================================================================================
#endregion

        #region events
		// ==========================================================================================
		public delegate void NavigationButtonClickEventHandler(object sender, ButtonClickedEventArgs e);
		// ==========================================================================================
        [Category("Action")]
        [Description("Uccurs when button is clicked")]
		public event	NavigationButtonClickEventHandler	ButtonClick;
		// ==========================================================================================
#endregion

        #region constructor
		// ==========================================================================================
		public NavigationButton()
		{
			// Order matters: SetButtonImages must run before ResizeControl, because it sets
			// m_numberButtons, which decides how many children ResizeControl shows.
			InitializeComponent();
			SetButtonImages();
			ResizeControl();
			this.DrawButtonImages();
		}
		// ==========================================================================================
		protected override void Dispose(bool disposing)
		{
			// components owns imgButtons, which was created with this container; the child buttons
			// are in Controls and are disposed by the base class.
			if (disposing && components != null)
				components.Dispose();
			base.Dispose(disposing);
		}
		// ==========================================================================================
#endregion

        #region properties
		// ==========================================================================================
		[Bindable(true)]
		[Browsable(true)]
		[Category("Navigation Button")]
		[DefaultValue(ButtonOrientation.ButtonVertical)]
		[Description("Specifies the draw direction of multiple-button images.")]
		public ButtonOrientation ButtonOrientation
		{
			get	{	return m_buttonOrientation;	}
			set	{
					m_buttonOrientation = value;
					// Only the layout changes here, so images and the default action are left as
					// they are.
					ResizeControl();
					DrawButtonImages();
				}
		}
		// ==========================================================================================
		[Bindable(true)]
		[Browsable(true)]
		[Category("Navigation Button")]
		[DefaultValue(ButtonFunction.ButtonOk)]
		[Description("Specifies the default return value for the control.")]
		public ButtonFunction DefaultAction
		{
			get	{	return m_buttonDefault;	}
			set	{
					m_buttonDefault = value;
					// The value is stored and then may be replaced: setting ButtonApply while the
					// style is ButtonOkCancel leaves ButtonOk, because Apply is not shown.
					ValidateDefaultAction();
				}
		}
		// ==========================================================================================
		[Bindable(true)]
		[Browsable(true)]
		[Category("Navigation Button")]
		[DefaultValue(ButtonStyle.ButtonOkCancel)]
		[Description("Specifies the combination of button images to be shown.")]
		public ButtonStyle ButtonStyle
		{
			get	{	return m_buttonStyle;	}
			set	{
					// The steps run in dependency order: images and count first, then layout from
					// the new count, then repaint, then the default is brought back within the new
					// set of functions.
					m_buttonStyle = value;
					SetButtonImages();
					ResizeControl();
					DrawButtonImages();
					ValidateDefaultAction();
				}
		}
		// ==========================================================================================
		public override Color BackColor
		{
			get	{	return	base.BackColor;	}
			set	{
					// All three children get the colour, hidden ones too, so a child made visible
					// later by a style change matches. InitializeComponent also goes through this
					// setter, after the children are created.
					raisedButtonControl1.BackColor = value;
					raisedButtonControl2.BackColor = value;
					raisedButtonControl3.BackColor = value;
					base.BackColor = value;
				}
		}
		// ==========================================================================================
#endregion

        #region private methods
		// ==========================================================================================
		private void SetButtonImages()
		{
			// The integer value of each ButtonFunction is both the tag stored on a child and the
			// index into imgButtons, so the image list order must follow the enum order. Children
			// that a style does not use keep their old tag and image; ResizeControl hides them. A
			// style missing from this switch leaves m_numberButtons unchanged.
			switch (m_buttonStyle)
			{
				case ButtonStyle.ButtonOkOnly:
					raisedButtonControl1.ButtonTag	  = (int)ButtonFunction.ButtonOk;
					raisedButtonControl1.ButtonImage  = (System.Drawing.Bitmap)(imgButtons.Images[(int)ButtonFunction.ButtonOk]);
					// One button: ResizeControl later shows only raisedButtonControl1.
					m_numberButtons  = 1;
					break;

				case ButtonStyle.ButtonOkApply:
					raisedButtonControl1.ButtonTag	  = (int)ButtonFunction.ButtonOk;
					raisedButtonControl1.ButtonImage  = (System.Drawing.Bitmap)(imgButtons.Images[(int)ButtonFunction.ButtonOk]);
					raisedButtonControl2.ButtonTag	  = (int)ButtonFunction.ButtonApply;
					raisedButtonControl2.ButtonImage  = (System.Drawing.Bitmap)(imgButtons.Images[(int)ButtonFunction.ButtonApply]);
					m_numberButtons  = 2;
					break;

				case ButtonStyle.ButtonOkCancel:
					raisedButtonControl1.ButtonTag	  = (int)ButtonFunction.ButtonOk;
					raisedButtonControl1.ButtonImage  = (System.Drawing.Bitmap)(imgButtons.Images[(int)ButtonFunction.ButtonOk]);
					raisedButtonControl2.ButtonTag	  = (int)ButtonFunction.ButtonCancel;
					raisedButtonControl2.ButtonImage  = (System.Drawing.Bitmap)(imgButtons.Images[(int)ButtonFunction.ButtonCancel]);
					m_numberButtons  = 2;
					break;

				case ButtonStyle.ButtonOkApplyCancel:
					raisedButtonControl1.ButtonTag	  = (int)ButtonFunction.ButtonOk;
					raisedButtonControl1.ButtonImage  = (System.Drawing.Bitmap)(imgButtons.Images[(int)ButtonFunction.ButtonOk]);
					raisedButtonControl2.ButtonTag	  = (int)ButtonFunction.ButtonApply;
					raisedButtonControl2.ButtonImage  = (System.Drawing.Bitmap)(imgButtons.Images[(int)ButtonFunction.ButtonApply]);
					raisedButtonControl3.ButtonTag	  = (int)ButtonFunction.ButtonCancel;
					raisedButtonControl3.ButtonImage  = (System.Drawing.Bitmap)(imgButtons.Images[(int)ButtonFunction.ButtonCancel]);
					m_numberButtons  = 3;
					break;

				// Next comes first, so it sits at the top in vertical layout and at the left in
				// horizontal layout.
				case ButtonStyle.ButtonNextBack:
					raisedButtonControl1.ButtonTag	  = (int)ButtonFunction.ButtonNext;
					raisedButtonControl1.ButtonImage  = (System.Drawing.Bitmap)(imgButtons.Images[(int)ButtonFunction.ButtonNext]);
					raisedButtonControl2.ButtonTag	  = (int)ButtonFunction.ButtonBack;
					raisedButtonControl2.ButtonImage  = (System.Drawing.Bitmap)(imgButtons.Images[(int)ButtonFunction.ButtonBack]);
					m_numberButtons  = 2;
					break;

				case ButtonStyle.ButtonNextBackCancel:
					raisedButtonControl1.ButtonTag	  = (int)ButtonFunction.ButtonNext;
					raisedButtonControl1.ButtonImage  = (System.Drawing.Bitmap)(imgButtons.Images[(int)ButtonFunction.ButtonNext]);
					raisedButtonControl2.ButtonTag	  = (int)ButtonFunction.ButtonBack;
					raisedButtonControl2.ButtonImage  = (System.Drawing.Bitmap)(imgButtons.Images[(int)ButtonFunction.ButtonBack]);
					raisedButtonControl3.ButtonTag	  = (int)ButtonFunction.ButtonCancel;
					raisedButtonControl3.ButtonImage  = (System.Drawing.Bitmap)(imgButtons.Images[(int)ButtonFunction.ButtonCancel]);
					m_numberButtons  = 3;
					break;

				case ButtonStyle.ButtonCancelOnly:
					raisedButtonControl1.ButtonTag	  = (int)ButtonFunction.ButtonCancel;
					raisedButtonControl1.ButtonImage  = (System.Drawing.Bitmap)(imgButtons.Images[(int)ButtonFunction.ButtonCancel]);
					m_numberButtons  = 1;
					break;
			}
	}
		// ==========================================================================================
		private void DrawButtonImages()
		{
			// Only the children in use are invalidated; hidden ones are skipped.
			raisedButtonControl1.Invalidate();
			if (m_numberButtons >= 2)
			{
				raisedButtonControl2.Invalidate();
				if (m_numberButtons == 3)
					raisedButtonControl3.Invalidate();
			}
		}
		// ==========================================================================================
		private void ResizeControl()
		{
			// Every child is 24 by 24 pixels, and the position and size arithmetic below depends
			// on this fixed size.
			raisedButtonControl1.Size = new System.Drawing.Size(24, 24);
			raisedButtonControl2.Size = new System.Drawing.Size(24, 24);
			raisedButtonControl3.Size = new System.Drawing.Size(24, 24);

			// With a count of zero this block is skipped, so visibility, positions and the
			// control's size stay as they were.
			if (m_numberButtons > 0)
			{
				raisedButtonControl1.Visible = true;
				// Children 2 and 3 are hidden first and then shown again as the count allows, so a
				// change from three buttons to one hides the extra two.
				raisedButtonControl2.Visible = false;
				raisedButtonControl3.Visible = false;
				if (m_numberButtons >= 2)
				{
					raisedButtonControl2.Visible = true;
					if (m_numberButtons == 3)
						raisedButtonControl3.Visible = true;
				}

				if (m_buttonOrientation == ButtonOrientation.ButtonVertical)
				{
					raisedButtonControl1.Location = new System.Drawing.Point(0, 0);
					raisedButtonControl2.Location = new System.Drawing.Point(0, 24);
					raisedButtonControl3.Location = new System.Drawing.Point(0, 48);
					// The height is the count times one child's height; for example, three buttons
					// in vertical layout give a 24 by 72 control. Children beyond the count still
					// get positions but are not visible.
					this.Size = new System.Drawing.Size(raisedButtonControl1.Width, m_numberButtons * raisedButtonControl1.Height);
				}
				else
				{
					raisedButtonControl1.Location = new System.Drawing.Point(0,  0);
					raisedButtonControl2.Location = new System.Drawing.Point(24, 0);
					raisedButtonControl3.Location = new System.Drawing.Point(48, 0);
					// The width is the count times one child's width; for example, two buttons in
					// horizontal layout give a 48 by 24 control.
					this.Size = new System.Drawing.Size(m_numberButtons * raisedButtonControl1.Width, raisedButtonControl1.Height);
				}
			}
		}
		// ==========================================================================================
		private void ValidateDefaultAction()
		{
			// When the default is not among the functions the style shows, it falls back to the
			// style's first button. For example, ButtonNextBack with a default of ButtonOk becomes
			// ButtonNext, and ButtonCancelOnly always forces ButtonCancel.
			switch (m_buttonStyle)
			{
				case ButtonStyle.ButtonOkOnly:
					if (m_buttonDefault != ButtonFunction.ButtonOk)			// The only available option
						m_buttonDefault = ButtonFunction.ButtonOk;
					break;

				case ButtonStyle.ButtonOkApply:
					if (m_buttonDefault != ButtonFunction.ButtonOk &&
							m_buttonDefault != ButtonFunction.ButtonApply)
						m_buttonDefault = ButtonFunction.ButtonOk;
					break;

				case ButtonStyle.ButtonOkCancel:
					if (m_buttonDefault != ButtonFunction.ButtonOk &&
							m_buttonDefault != ButtonFunction.ButtonCancel)
						m_buttonDefault = ButtonFunction.ButtonOk;
					break;

				case ButtonStyle.ButtonOkApplyCancel:
					if (m_buttonDefault != ButtonFunction.ButtonOk &&
							m_buttonDefault != ButtonFunction.ButtonApply &&
							m_buttonDefault != ButtonFunction.ButtonCancel)
						m_buttonDefault = ButtonFunction.ButtonOk;
					break;

				case ButtonStyle.ButtonNextBack:
					if (m_buttonDefault != ButtonFunction.ButtonNext &&
							m_buttonDefault != ButtonFunction.ButtonBack)
						m_buttonDefault = ButtonFunction.ButtonNext;
					break;

				case ButtonStyle.ButtonNextBackCancel:
					if (m_buttonDefault != ButtonFunction.ButtonNext &&
							m_buttonDefault != ButtonFunction.ButtonBack &&
							m_buttonDefault != ButtonFunction.ButtonCancel)
						m_buttonDefault = ButtonFunction.ButtonNext;
					break;

				case ButtonStyle.ButtonCancelOnly:
					if (m_buttonDefault != ButtonFunction.ButtonCancel)			// The only available option
						m_buttonDefault = ButtonFunction.ButtonCancel;
					break;
			}
		}
		// ==========================================================================================
		private void OnButtonClickEvent(object sender, RaisedButtonClickedEventArgs e)
		{		
			// The clicked child's tag holds the value SetButtonImages gave it, so casting it back
			// yields the function of the button that was actually pressed. With no subscribers the
			// click is dropped.
			if (ButtonClick != null)
			{
				ButtonClickedEventArgs eventArgs
					= new ButtonClickedEventArgs((ButtonFunction)e.RaisedButtonTag);
				ButtonClick(this, eventArgs);
			}
		}
		// ==========================================================================================
		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint(e);
			// Each repaint of this control also asks the visible children to repaint.
			this.DrawButtonImages();
		}
		// ==========================================================================================
#endregion

        #region IButtonControl overrides
		// ==========================================================================================
		public System.Windows.Forms.DialogResult DialogResult
		{
			// This control never sets a dialog result itself, and the setter ignores any value. A
			// form must close itself from the ButtonClick handler.
			get	{	return	System.Windows.Forms.DialogResult.None;	}
			set	{}
		}
		// ==========================================================================================
		public void NotifyDefault(bool value)
		{
		}
		// ==========================================================================================
		public void PerformClick()
		{
			// Raises the same event as a real click, but with DefaultAction as the function, so a
			// form that uses this control as its accept button gets the default on Enter.
			if (ButtonClick != null)
			{
				ButtonClickedEventArgs eventArgs
								= new ButtonClickedEventArgs(m_buttonDefault);
				ButtonClick(this, eventArgs);
			}
		}
		// ==========================================================================================
#endregion

        #region private member variables 
		// ==========================================================================================
		private RaisedButtonControl raisedButtonControl1;
		/// <summary>
		/// The three children are created once in InitializeComponent and reused for every style;
		/// only their tag, image, visibility and position change.
		/// </summary>
		private RaisedButtonControl raisedButtonControl2;
		private RaisedButtonControl raisedButtonControl3;
		/// <summary>
		/// Holds the 16 by 16 button images read from the resource stream. Magenta is treated as
		/// transparent, and the images are indexed by the ButtonFunction value.
		/// </summary>
		private System.Windows.Forms.ImageList imgButtons;
		/// <summary>
		/// Container created in InitializeComponent that owns imgButtons and is disposed in
		/// Dispose.
		/// </summary>
		private System.ComponentModel.IContainer components;
		// ==========================================================================================
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(NavigationButton));
			this.raisedButtonControl1 = new RaisedButtonControl();
			this.raisedButtonControl2 = new RaisedButtonControl();
			this.raisedButtonControl3 = new RaisedButtonControl();
			this.imgButtons = new System.Windows.Forms.ImageList(this.components);
			this.SuspendLayout();
			// 
			// raisedButtonControl1
			// 
			this.raisedButtonControl1.ButtonHoverColor = System.Drawing.Color.Beige;
			this.raisedButtonControl1.ButtonHoverSelectedColor = System.Drawing.Color.Cornsilk;
			this.raisedButtonControl1.ButtonImage = null;
			this.raisedButtonControl1.ButtonNormalColor = System.Drawing.SystemColors.Control;
			this.raisedButtonControl1.ButtonSelectedColor = System.Drawing.Color.Ivory;
			this.raisedButtonControl1.ButtonText = "";
			this.raisedButtonControl1.ButtonTextColor = System.Drawing.SystemColors.ControlText;
			this.raisedButtonControl1.CentreX = true;
			this.raisedButtonControl1.CentreY = true;
			this.raisedButtonControl1.DrawFocusRectangle = true;
			this.raisedButtonControl1.Location = new System.Drawing.Point(0, 0);
			this.raisedButtonControl1.Name = "raisedButtonControl1";
			this.raisedButtonControl1.Selected = false;
			this.raisedButtonControl1.Size = new System.Drawing.Size(24, 24);
			this.raisedButtonControl1.TabIndex = 3;
			this.raisedButtonControl1.TextPosition = Bentley.RalmeNo.UI.Controls.TextBitmapPosition.TextBelowBitmap;
			this.raisedButtonControl1.ToggleButton = false;
			this.raisedButtonControl1.TransparentBitmap = false;
			this.raisedButtonControl1.RaisedButtonClick += new RaisedButtonControl.RaisedButtonClickEventHandler(this.OnButtonClickEvent);
			// 
			// raisedButtonControl2
			// 
			this.raisedButtonControl2.ButtonHoverColor = System.Drawing.Color.Beige;
			this.raisedButtonControl2.ButtonHoverSelectedColor = System.Drawing.Color.Cornsilk;
			this.raisedButtonControl2.ButtonImage = null;
			this.raisedButtonControl2.ButtonNormalColor = System.Drawing.SystemColors.Control;
			this.raisedButtonControl2.ButtonSelectedColor = System.Drawing.Color.Ivory;
			this.raisedButtonControl2.ButtonText = "";
			this.raisedButtonControl2.ButtonTextColor = System.Drawing.SystemColors.ControlText;
			this.raisedButtonControl2.CentreX = true;
			this.raisedButtonControl2.CentreY = true;
			this.raisedButtonControl2.DrawFocusRectangle = true;
			this.raisedButtonControl2.Location = new System.Drawing.Point(0, 32);
			this.raisedButtonControl2.Name = "raisedButtonControl2";
			this.raisedButtonControl2.Selected = false;
			this.raisedButtonControl2.Size = new System.Drawing.Size(24, 24);
			this.raisedButtonControl2.TabIndex = 4;
			this.raisedButtonControl2.TextPosition = Bentley.RalmeNo.UI.Controls.TextBitmapPosition.TextBelowBitmap;
			this.raisedButtonControl2.ToggleButton = false;
			this.raisedButtonControl2.TransparentBitmap = false;
			this.raisedButtonControl2.RaisedButtonClick += new RaisedButtonControl.RaisedButtonClickEventHandler(this.OnButtonClickEvent);
			// 
			// raisedButtonControl3
			// 
			this.raisedButtonControl3.ButtonHoverColor = System.Drawing.Color.Beige;
			this.raisedButtonControl3.ButtonHoverSelectedColor = System.Drawing.Color.Cornsilk;
			this.raisedButtonControl3.ButtonImage = null;
			this.raisedButtonControl3.ButtonNormalColor = System.Drawing.SystemColors.Control;
			this.raisedButtonControl3.ButtonSelectedColor = System.Drawing.Color.Ivory;
			this.raisedButtonControl3.ButtonText = "";
			this.raisedButtonControl3.ButtonTextColor = System.Drawing.SystemColors.ControlText;
			this.raisedButtonControl3.CentreX = true;
			this.raisedButtonControl3.CentreY = true;
			this.raisedButtonControl3.DrawFocusRectangle = true;
			this.raisedButtonControl3.Location = new System.Drawing.Point(0, 64);
			this.raisedButtonControl3.Name = "raisedButtonControl3";
			this.raisedButtonControl3.Selected = false;
			this.raisedButtonControl3.Size = new System.Drawing.Size(24, 24);
			this.raisedButtonControl3.TabIndex = 5;
			this.raisedButtonControl3.TextPosition = Bentley.RalmeNo.UI.Controls.TextBitmapPosition.TextBelowBitmap;
			this.raisedButtonControl3.ToggleButton = false;
			this.raisedButtonControl3.TransparentBitmap = false;
			this.raisedButtonControl3.RaisedButtonClick += new RaisedButtonControl.RaisedButtonClickEventHandler(this.OnButtonClickEvent);
			// 
			// imgButtons
			// 
			this.imgButtons.ImageSize = new System.Drawing.Size(16, 16);
			this.imgButtons.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imgButtons.ImageStream")));
			this.imgButtons.TransparentColor = Color.Magenta;
			// 
			// NavigationButtonControl
			//
			this.BackColor = System.Drawing.SystemColors.Control;
			this.Controls.Add(this.raisedButtonControl1);
			this.Controls.Add(this.raisedButtonControl2);
			this.Controls.Add(this.raisedButtonControl3);
			this.Name = "NavigationButton";
			this.Size = new System.Drawing.Size(104, 104);
			this.ResumeLayout(false);
		}
		// ==========================================================================================
		#endregion

	} // End NavigationButtonControl




} // End namespace
