using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace BRIVABEX.Dialogs.MessageBoxEx
{
	/// <summary>
	/// The message box the parts show over their own forms: caption, message text, an icon, the buttons
	/// of a MessageBoxButtons value (or MessageBoxExButtons) and a default button. Show returns the
	/// value of the clicked button (the DialogResult name, e.g. "OK", for the standard buttons).
	/// The parts set Location before Show, so the box opens where they place it.
	/// </summary>
	public class MessageBoxEx : Form
	{
		private readonly Label _message = new Label();
		private readonly PictureBox _icon = new PictureBox();
		private readonly FlowLayoutPanel _buttonPanel = new FlowLayoutPanel();
		private readonly List<MessageBoxExButton> _buttons = new List<MessageBoxExButton>();
		private MessageBoxExIcon _iconKind = MessageBoxExIcon.None;
		private int _defaultButton = 1;
		private string _result = null;

		/// <summary>The part's Application object that opened this box.</summary>
		public object ApplicationObject { get; private set; }

		public MessageBoxEx()
		{
			FormBorderStyle = FormBorderStyle.FixedDialog;
			StartPosition = FormStartPosition.Manual;
			MaximizeBox = false;
			MinimizeBox = false;
			ShowInTaskbar = false;
			_icon.Location = new Point(12, 12);
			_icon.Size = new Size(32, 32);
			_message.AutoSize = true;
			_message.Location = new Point(56, 12);
			_message.MaximumSize = new Size(420, 0);
			_buttonPanel.FlowDirection = FlowDirection.RightToLeft;
			_buttonPanel.Dock = DockStyle.Bottom;
			_buttonPanel.Height = 40;
			Controls.Add(_icon);
			Controls.Add(_message);
			Controls.Add(_buttonPanel);
		}

		public string Caption
		{
			get { return base.Text; }
			set { base.Text = value; }
		}

		/// <summary>The message shown in the box (the caption is Caption).</summary>
		public new string Text
		{
			get { return _message.Text; }
			set { _message.Text = value; }
		}

		public new MessageBoxExIcon Icon
		{
			get { return _iconKind; }
			set
			{
				_iconKind = value;
				_icon.Image = SystemIconFor(value)?.ToBitmap();
			}
		}

		public void AddButton(MessageBoxExButton button)
		{
			_buttons.Add(button);
		}

		/// <summary>The buttons of a standard MessageBoxButtons value, in their usual order.</summary>
		public void AddButtons(MessageBoxButtons buttons)
		{
			foreach (DialogResult r in ResultsOf(buttons))
				AddButton(new MessageBoxExButton
				{
					Text = r.ToString(),
					Value = r.ToString(),
					IsCancelButton = r == DialogResult.Cancel || (buttons == MessageBoxButtons.OK && r == DialogResult.OK)
				});
		}

		/// <summary>One-based index of the button that has the focus when the box opens.</summary>
		public void SetDefaultButton(int default_button)
		{
			_defaultButton = default_button;
		}

		public void SetApplicationObject(object application)
		{
			ApplicationObject = application;
		}

		/// <summary>Creates the button controls and sizes the box to its message and buttons.</summary>
		public void DoLayout()
		{
			_buttonPanel.Controls.Clear();
			// The panel flows right to left: add the last button first so they read in order.
			for (int i = _buttons.Count - 1; i >= 0; i--)
			{
				MessageBoxExButton b = _buttons[i];
				Button control = new Button { Text = b.Text, Tag = b, AutoSize = true };
				control.Click += (s, e) => Close(((MessageBoxExButton)((Button)s).Tag).Value);
				_buttonPanel.Controls.Add(control);
				if (b.IsCancelButton) CancelButton = control;
				if (i == _defaultButton - 1) AcceptButton = control;
			}
			int width = Math.Max(_message.PreferredSize.Width + 80, _buttons.Count * 90 + 20);
			int height = Math.Max(_message.PreferredSize.Height, 32) + 40 + 40;
			ClientSize = new Size(Math.Max(width, 200), height);
		}

		/// <summary>Closes the box with the given button value as its result.</summary>
		public void Close(string value)
		{
			_result = value;
			Close();
		}

		public string Show(IWin32Window owner)
		{
			_result = null;
			if (AcceptButton is Button accept) ActiveControl = accept;
			ShowDialog(owner);
			return ResultOrCancel();
		}

		public new string Show()
		{
			_result = null;
			if (AcceptButton is Button accept) ActiveControl = accept;
			ShowDialog();
			return ResultOrCancel();
		}

		// Closed without a button (the window's close box): the cancel button's value, else Cancel.
		private string ResultOrCancel()
		{
			if (_result != null) return _result;
			foreach (MessageBoxExButton b in _buttons)
				if (b.IsCancelButton) return b.Value;
			return DialogResult.Cancel.ToString();
		}

		private static IEnumerable<DialogResult> ResultsOf(MessageBoxButtons buttons)
		{
			switch (buttons)
			{
				case MessageBoxButtons.OKCancel: return new[] { DialogResult.OK, DialogResult.Cancel };
				case MessageBoxButtons.AbortRetryIgnore: return new[] { DialogResult.Abort, DialogResult.Retry, DialogResult.Ignore };
				case MessageBoxButtons.YesNoCancel: return new[] { DialogResult.Yes, DialogResult.No, DialogResult.Cancel };
				case MessageBoxButtons.YesNo: return new[] { DialogResult.Yes, DialogResult.No };
				case MessageBoxButtons.RetryCancel: return new[] { DialogResult.Retry, DialogResult.Cancel };
				default: return new[] { DialogResult.OK };
			}
		}

		private static Icon SystemIconFor(MessageBoxExIcon icon)
		{
			switch (icon)
			{
				case MessageBoxExIcon.Hand:
				case MessageBoxExIcon.Stop:
				case MessageBoxExIcon.Error: return SystemIcons.Error;
				case MessageBoxExIcon.Question: return SystemIcons.Question;
				case MessageBoxExIcon.Exclamation:
				case MessageBoxExIcon.Warning: return SystemIcons.Warning;
				case MessageBoxExIcon.Asterisk:
				case MessageBoxExIcon.Information: return SystemIcons.Information;
				default: return null;
			}
		}
	}
}
