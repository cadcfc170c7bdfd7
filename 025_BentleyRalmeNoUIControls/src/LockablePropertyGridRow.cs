/*
 * Shows one property of a lockable property grid as four controls (label, type editor, lock icon,
 * tool icon) placed in columns 0 to 3 of the parent TableLayoutPanel at the row's index. The
 * constructor builds the controls, applies the stored lock state and then copies the property
 * value into the editor. Each key typed in the editor opens a 1.5 second "editing" window in which
 * UpdateValue and UpdateLock leave the editor alone. Enter locks the row (so does leaving it after
 * typing), End unlocks it, and clicking the lock icon toggles it, all through SetLockedValue. The
 * nested editor class copies its Editing flag into a private field of its base class through
 * reflection.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Windows.Forms;
using System.ComponentModel;
using System.Drawing;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.GeometryNET;
using Bentley.UI.Controls.WinForms;
using Bentley.RalmeNo.Formatting;


namespace Bentley.RalmeNo.UI.Controls
    {
    /// <summary>
    /// The row is not a Control itself; it owns four controls that live in the parent panel, and
    /// each control's Tag points back to the row.
    /// </summary>
    [ToolboxItem(false)]
    [CLSCompliant(false)]
    public class LockablePropertyGridRow
        {
        
        /// <summary>
        /// Row of the parent panel that holds the four controls; the Index setter also copies it
        /// into the editor's TabIndex.
        /// </summary>
        private int m_index;
        private MouseTransparentLabel m_label;
        private LPGRECTypeEditorControl m_typeEditor;
        private MouseTransparentPictureBox m_lock;
        private MouseTransparentPictureBox m_tool;
        /// <summary>
        /// True only while SetLockedValue runs; it blocks UpdateValue, SelectAllIfFocused and any
        /// nested SetLockedValue call.
        /// </summary>
        private bool m_suspendUpdate;
        /// <summary>
        /// Set by every key press through StartEditing and cleared at the end of a completed
        /// SetLockedValue; TypeEditorValidated locks the row only while it is true.
        /// </summary>
        private bool m_valueTyped;
        /// <summary>
        /// Created on the first key press; it clears Editing 1500 ms after the most recent key
        /// press.
        /// </summary>
        private System.Windows.Forms.Timer m_editingTimer;

        private IECPropertyValue m_propertyValue;
        private LockablePropertyGrid m_parentGrid;
        private TableLayoutPanel m_parentPanel;
        /// <summary>
        /// May be null; then Locked reports Unlocked, SetLockedValue returns false and clicks on
        /// the lock icon do nothing.
        /// </summary>
        private IECPropertyValue m_lockProperty;
        /// <summary>
        /// Makes ToolTipsPopup return at once if Popup is raised again while the handler is still
        /// running.
        /// </summary>
        private bool m_tipRecursionLock;
        /// <summary>
        /// Carries the Enter decision from TypeEditorPreKeyDown to TypeEditorKeyUp; while true,
        /// KeyUp does not move focus to the next control.
        /// </summary>
        private bool m_enterKeySurpressed;
        private ToolTip m_toolTips;
        private System.ComponentModel.IContainer components;

		internal IECPropertyValue LockProperty 
			{
			get 
				{
				return m_lockProperty; 
				}
			}

        internal bool SuspendUpdate 
			{
			get 
				{
				return m_suspendUpdate;
				}
			}

        /// <summary>
        /// Constructor for LockablePropertyGridRow.
		/// </summary>
		/// <param name="index">The index of this row in the grid.</param>
		/// <param name="parentPanel">The TablyLayoutPanel being used in the grid.</param>
		/// <param name="parentGrid">The LockablePropertyGrid containing this row.</param>
		/// <param name="propertyValue">The IECPropertyValue this row edits.</param>
		/// <param name="lockProperty">An IECPropertyValue used for storing the locked state of this row.</param>
		/// <param name="hasTool">If true, the row will display a "tool" button.</param>
        /// <exception cref="ArgumentNullException">Argument cannot be null.</exception>
        public LockablePropertyGridRow(int index, TableLayoutPanel parentPanel, LockablePropertyGrid parentGrid, IECPropertyValue propertyValue, IECPropertyValue lockProperty, bool hasTool)
            {
            if (parentGrid == null)
                throw new ArgumentNullException("parentGrid");
            if (propertyValue == null)
                throw new ArgumentNullException("propertyValue");

            Graphics graphics = parentGrid.CreateGraphics();
            
            // These fields must be set before InitializeComponent, which uses m_index and
            // m_parentPanel to place the controls.
            m_index = index;
			m_parentPanel = parentPanel;
            m_parentGrid = parentGrid;
            m_propertyValue = propertyValue;
			m_lockProperty = lockProperty;

            InitializeComponent(m_propertyValue, graphics);
            
            m_label.Tag = this; 
            m_tool.Tag = this; 
            m_lock.Tag = this; 
            m_typeEditor.Tag = this; 

            // pseudo mouse clickable labels
            // we're only interested in the .Click event
            m_tool.Clickable = true; 
            m_lock.Clickable = true; 

            // Sets the lock icon and the editor's read-only state from the stored value; the int
            // is cast straight to LockedStatus.
            if (m_lockProperty != null)
                SetLockedValue((LockedStatus)m_lockProperty.IntValue);

            // tool visible/invisible
            if (hasTool)
                m_tool.Image = m_parentGrid.ToolImage;
            else
                m_tool.Visible = false;

			// Runs after SetLockedValue, so a read-only property stays read-only at construction
			// even when its lock state is Locked or Unlocked; a later SetLockedValue call can
			// still clear ReadOnly.
			if (m_propertyValue.IsReadOnly)
				{
				m_typeEditor.ReadOnly = true;
				m_typeEditor.TabStop = false;
				}

            // Neither m_suspendUpdate nor Editing is set yet, so SyncValue always runs here.
            UpdateValue();
            }

        /// <summary>
        /// Gets whether or not row's type editor has the keyboard input focus.
        /// </summary>
		/// <returns>True if the row's editor has the input focus, or false otherwise.</returns>
        public bool ContainsFocus { get { return m_typeEditor.ContainsFocus || m_lock.ContainsFocus || m_tool.ContainsFocus || m_label.ContainsFocus; } }

        /// <summary>
        /// Gets the locked status of this row.
        /// </summary>
        public LockedStatus Locked { get { if (m_lockProperty != null) return (LockedStatus)m_lockProperty.IntValue; else return LockedStatus.Unlocked; } }

        /// <summary>
        /// Gets the display name of the property this row is editing.
        /// </summary>
        public string PropertyName { get { return m_propertyValue.Property.Name; } }

        /// <summary>
        /// Gets or sets the native value for the propertyValue for this FieldLock.
        /// </summary>
        public object NativeValue
		{
            get
            {
				if (m_propertyValue != null)
					{
					return m_propertyValue.NativeValue;
					}

				return null;
            }

            set
            {
				// With no property value, setting does nothing and getting returns null.
				if (m_propertyValue == null)
					return;

				// A null value is written only when the current value is non-null, which avoids a
				// redundant write and never calls Equals on null.
				if (value == null)
					{
					if (m_propertyValue.NativeValue != null)
						{
						m_propertyValue.NativeValue = value;

						}
					return;
					}

				// Writes only when the value differs; setting 5.0 on a property already holding
				// 5.0 leaves it untouched.
				if (!value.Equals (this.NativeValue))
					{
					m_propertyValue.NativeValue = value;
					}
			}
			}

        /// <summary>
        /// Gets or sets the string value for the propertyValue for this FieldLock.
        /// </summary>
        public string StringValue
        {
            // Reads and writes the editor's text, not the property; the property changes only
            // through NativeValue or the editor's own commit.
            get { return m_typeEditor.StringValue; }
            set { m_typeEditor.StringValue = value; }
        }

        /// <summary>
        /// Gets or sets whether or not this field is readonly.
        /// </summary>
        public bool ReadOnly
        {
            // Maps to Enabled, which is separate from the editor's ReadOnly flag that
            // SetLockedValue controls.
            get { return !m_typeEditor.Enabled; }

            set 
                { 
                m_typeEditor.Enabled = !value;
                m_label.Enabled = !value;
                }
        }

        /// <summary>
        /// Gets the underlying IECPropertyValue assigned at construction time.
        /// </summary>
        public IECPropertyValue PropertyValue { get { return m_propertyValue; } }

        /// <summary>
        /// Gets or sets the background color of the editor.
        /// </summary>
        public Color BackColor
		{
            get { return m_label.BackColor; }
            set
				{
				// The label and both icons always take the color; the editor takes it only in flat
				// (FixedSingle) layout and otherwise keeps the window color.
				m_label.BackColor = value;

                if (this.BorderStyle == System.Windows.Forms.BorderStyle.FixedSingle)
					{
					m_typeEditor.BackColor = value;
					}
				else
					{
					m_typeEditor.BackColor = SystemColors.Window;
					}


				m_lock.BackColor = value;
				m_tool.BackColor = value;
				}
			}

        /// <summary>
        /// Gets or sets the foreground color of the editor.
        /// </summary>
        public Color ForeColor
		{
            get { return m_label.ForeColor; }
            set
				{
				m_label.ForeColor = value;
				m_typeEditor.ForeColor = value;
				m_lock.ForeColor = value;
				m_tool.ForeColor = value;
				}
			}

        /// <summary>
        /// Gets or sets the BorderStyle of the editor.
        /// </summary>
        public BorderStyle BorderStyle
		{
            get
				{
				// The getter reports the parent grid's style, while the setter only lays out this
				// row's controls, so the two can differ.
				return m_parentGrid.BorderStyle;
				}
            set
				{
				this.Layout(value);
				}
			}

        /// <summary>
        /// FixedSingle gives a borderless 80x14 editor in the row's back color; any other style
        /// gives a Fixed3D 108x14 editor with a 2-pixel margin and the window color.
        /// </summary>
        private void Layout(BorderStyle value)
			{
			if (value == BorderStyle.FixedSingle)
				{
				m_label.BorderStyle = BorderStyle.None;

				m_typeEditor.BorderStyle = BorderStyle.None;
				m_typeEditor.Height = 14;
				// Uses the label's back color, since that is where BackColor is stored.
				m_typeEditor.BackColor = this.BackColor;
				m_typeEditor.Size = new System.Drawing.Size(80, 14);
				return;
				}

            // 3D layout.

            m_label.BringToFront();
			m_label.BorderStyle = BorderStyle.None;

			m_typeEditor.BorderStyle = BorderStyle.Fixed3D;
			m_typeEditor.Height = 13;
            m_typeEditor.BackColor = SystemColors.Window;
            m_typeEditor.Size = new System.Drawing.Size(108, 14);
			m_typeEditor.Margin = new System.Windows.Forms.Padding(2);
			}

        /// <summary>
        /// The setter moves all four controls to the new panel row and keeps the editor's TabIndex
        /// equal to the row, so tab order follows row order.
        /// </summary>
        public int Index 
			{ 
			get { return m_index; } 
			
			set
				{
                if (m_index == value && m_parentPanel.GetCellPosition(m_typeEditor).Row == value)
                    {
                    // Do nothing if the row isn't being changed
                    // There is a bug in TableLayoutPanel that causes an InvalidOperation exception
                    // if you setting the same cell position more than once in a .NET 1.0 app.
                    m_typeEditor.TabIndex = m_index;
                    return;
                    }
                m_index = value;
                
                // Columns here are label 0, editor 1, lock 2, tool 3, matching the
                // column numbers InitializeComponent passes to Controls.Add.
                m_parentPanel.SetCellPosition(m_label, new TableLayoutPanelCellPosition(0, m_index));
                m_parentPanel.SetCellPosition(m_typeEditor, new TableLayoutPanelCellPosition(1, m_index));
                m_parentPanel.SetCellPosition(m_lock, new TableLayoutPanelCellPosition(2, m_index));
                m_parentPanel.SetCellPosition(m_tool, new TableLayoutPanelCellPosition(3, m_index));
                m_typeEditor.TabIndex = m_index;
				}
			}

        /// <summary>
        /// Skipped while the user is typing (within 1.5 s of the last key) or while SetLockedValue
        /// runs, so an outside refresh does not overwrite typed text.
        /// </summary>
        public void UpdateValue()
            {
            //Suppress if we're updating the strings somewhere else.
            if (!m_suspendUpdate && !m_typeEditor.Editing)
                {
                m_typeEditor.SyncValue();
                }
            }

        /// <summary>
        /// Same guard as UpdateValue, plus the editor must have focus.
        /// </summary>
        public void SelectAllIfFocused()
            {
            //Suppress if we're updating the strings somewhere else.
            if (!m_suspendUpdate && !m_typeEditor.Editing && m_typeEditor.Focused)
                {
                m_typeEditor.SelectAllTextBox();
                }
            }

        /// <summary>
        /// Re-reads the stored lock state; skipped while the user is typing so the icon and
        /// read-only state do not change under them.
        /// </summary>
        public void UpdateLock()
			{
			if (m_lockProperty != null && !m_typeEditor.Editing)
				{
				this.SetLockedValue((LockedStatus)m_lockProperty.IntValue);
                }
			}
        
        /// <summary>
        /// Disposes of the row
        /// </summary>
        public void Dispose()
            {
            //Remove the controls from the LPG collection
            m_parentGrid.Controls.Remove(m_tool);
            m_parentGrid.Controls.Remove(m_lock);
            m_parentGrid.Controls.Remove(m_typeEditor);
            m_parentGrid.Controls.Remove(m_label);

            // After removal the controls are disposed; disposing components also releases
            // m_toolTips, which was created inside it.
            m_tool.Dispose();
            m_lock.Dispose();
            m_typeEditor.Dispose();
            m_label.Dispose();

            components.Dispose();
            }

        /// <summary>
        /// Hides the controls that exist for this row in the grid
        /// </summary>
        public void Hide()
            {
            // The controls stay in the panel and keep their cells; they are only hidden.
            m_tool.Hide();
            m_lock.Hide();
            m_typeEditor.Hide();
            m_label.Hide();
            }

        /// <summary>
        /// Builds the four controls and hooks up the editor's key, focus and validation events. The
        /// label shows the property's Description when it is non-empty and otherwise its
        /// DisplayLabel. Setting BorderStyle at the end runs Layout(FixedSingle), which resizes the
        /// editor, so the width given to panel column 1 is the editor's width after Layout.
        /// </summary>
        private void InitializeComponent(IECPropertyValue propertyValue, Graphics g)
            {
            this.components = new System.ComponentModel.Container();

            this.m_label = new MouseTransparentLabel();
            this.m_typeEditor = new LPGRECTypeEditorControl();
            this.m_lock = new MouseTransparentPictureBox();
            this.m_tool = new MouseTransparentPictureBox();

            this.m_toolTips = new System.Windows.Forms.ToolTip(this.components);

            ((System.ComponentModel.ISupportInitialize)(this.m_lock)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_tool)).BeginInit();

            // 
            // label
            // 
            this.m_label.AutoEllipsis = true;
            this.m_label.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.m_label.Margin = new System.Windows.Forms.Padding(0);
            this.m_label.Anchor = AnchorStyles.Left;
            this.m_label.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.m_label.Name = "m_label";
            this.m_label.AutoSize = true;
            this.m_label.TabIndex = 0;
            this.m_label.TabStop = false;
            if (propertyValue.Property.Description != null && propertyValue.Property.Description != String.Empty)
                this.m_label.Text = propertyValue.Property.Description;
            else
                this.m_label.Text = propertyValue.Property.DisplayLabel;

            // 
            // textBox
            // 
            this.m_typeEditor.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.m_typeEditor.ForeColor = SystemColors.WindowText;
            this.m_typeEditor.Name = "m_typeEditor";
            this.m_typeEditor.Anchor = AnchorStyles.Left;
            this.m_typeEditor.InitializeControl(propertyValue);
            this.m_typeEditor.Size = new System.Drawing.Size(m_typeEditor.GetPreferredSize(new Size(90,14), g).Width, 14);
			this.m_typeEditor.Margin = new System.Windows.Forms.Padding(0);
            this.m_typeEditor.TabIndex = 1;
            this.m_typeEditor.TabStop = true;
            this.m_typeEditor.PreKeyDown += new EventHandler<KeyEventArgs>(this.TypeEditorPreKeyDown);
            this.m_typeEditor.Validated += new System.EventHandler(this.TypeEditorValidated);
            this.m_typeEditor.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.TypeEditorKeyPress);
            this.m_typeEditor.KeyDown += new System.Windows.Forms.KeyEventHandler(this.TypeEditorKeyDown);
            this.m_typeEditor.KeyUp += new System.Windows.Forms.KeyEventHandler(this.TypeEditorKeyUp);
            this.m_typeEditor.TextBox.GotFocus += new System.EventHandler(this.TypeEditorGotFocus);
            // 
            // pictureBox1
            // 
            this.m_lock.Clickable = false;
            this.m_lock.Name = "m_lock";
            this.m_lock.Anchor = AnchorStyles.Left;
            this.m_lock.Size = new System.Drawing.Size(18,18);
            this.m_lock.Margin = new System.Windows.Forms.Padding(0);
            this.m_lock.Padding = new System.Windows.Forms.Padding(0);
            this.m_lock.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage;
            this.m_lock.TabIndex = 2;
            this.m_lock.TabStop = false;
            this.m_toolTips.SetToolTip(this.m_lock, "x");
            this.m_lock.Click += new System.EventHandler(this.LockClick);
            // 
            // pictureBox2
            // 
            this.m_tool.Clickable = false;
            this.m_tool.Name = "m_tool";
            this.m_tool.Anchor = AnchorStyles.Left;
            this.m_tool.Size = new System.Drawing.Size(18,18);
            this.m_tool.Margin = new System.Windows.Forms.Padding(0);
            this.m_tool.Padding = new System.Windows.Forms.Padding(0);
            this.m_tool.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage;
            this.m_tool.TabIndex = 3;
            this.m_tool.TabStop = false;
            this.m_toolTips.SetToolTip(this.m_tool, "x");
            this.m_tool.Click += new System.EventHandler(this.ToolClick);
            // 
            // toolTips
            //
            this.m_toolTips.Popup += new PopupEventHandler(this.ToolTipsPopup);

            this.BackColor = System.Drawing.SystemColors.Window;
            this.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;

			this.m_parentPanel.Controls.Add(this.m_tool, 3, m_index);
			this.m_parentPanel.Controls.Add(this.m_typeEditor ,1, m_index);
			this.m_parentPanel.Controls.Add(this.m_label, 0, m_index);
			this.m_parentPanel.Controls.Add(this.m_lock, 2, m_index);

			this.m_parentPanel.ColumnStyles[1].Width = this.m_typeEditor.Width;
            }

        /// <summary>
        /// Tells the grid which property now has focus, by property name.
        /// </summary>
        void TypeEditorGotFocus(object sender, EventArgs e)
            {
            m_parentGrid.DoRowFocusChanged(m_propertyValue.Property.Name);
            }


		/// <summary>
		/// Locks only if a key was typed since the last SetLockedValue, so values changed without
		/// typing do not lock the row.
		/// </summary>
		void TypeEditorValidated(object sender, EventArgs e)
			{
			if (m_valueTyped)
					this.SetLockedValue(LockedStatus.Locked);
            }




        /// <summary>
        /// Enter tries to lock the row before the editor handles the key. If SetLockedValue returns
        /// false (no lock property, or it is already running), the key goes on and KeyUp moves to
        /// the next control. Otherwise the key is suppressed while the row is still Unlocked, which
        /// happens when validation kept the focus, or when the editor was disposed, and KeyUp then
        /// stays put.
        /// </summary>
        void TypeEditorPreKeyDown(object sender, KeyEventArgs e)
			{
			if (e.KeyCode == Keys.Return)
				{
				if (this.SetLockedValue(LockedStatus.Locked) == false)
					{
					m_enterKeySurpressed = false;
					e.Handled = false;
					return;
					}
				// fix escape/enter combo causing a "ding" if a modal results (PropGrid)
				m_enterKeySurpressed = ((this.Locked==LockedStatus.Unlocked) || (((System.Windows.Forms.Control)sender).IsDisposed));
				e.SuppressKeyPress = m_enterKeySurpressed;
				}
			}

		/// <summary>
		/// End unlocks a Locked row and swallows the key, so the caret does not move; Linked rows
		/// are not affected.
		/// </summary>
		void TypeEditorKeyDown(object sender, KeyEventArgs e)
			{
			if (e.KeyCode == Keys.End)
				{
                if (this.Locked == LockedStatus.Locked)
                    {
                    SetLockedValue(LockedStatus.Unlocked);
                    e.SuppressKeyPress = true;
                    e.Handled = true;
                    }
				}
			}

        /// <summary>
        /// Each call restarts the timer, so keys pressed at 0 s and 1.0 s keep Editing true until
        /// 2.5 s.
        /// </summary>
        private void StartEditing()
            {
            m_valueTyped = true;
            m_typeEditor.Editing = true;
            if (m_editingTimer == null)
                {
                m_editingTimer = new Timer();
                m_editingTimer.Interval = 1500;
                m_editingTimer.Tick += new EventHandler(this.EditingTimerTick);
                }
            m_editingTimer.Stop();
            m_editingTimer.Start();
            }

        /// <summary>
        /// The timer fires once per editing window; the next key press starts it again.
        /// </summary>
        private void EditingTimerTick(object sender, EventArgs e)
            {
            m_editingTimer.Stop();
            m_typeEditor.Editing = false;
            }

        /// <summary>
        /// KeyPress runs before the character reaches the text; every key starts an editing window,
        /// and Enter ('\r') commits the editor's value to the property through NativeValue.
        /// </summary>
        void TypeEditorKeyPress(object sender, KeyPressEventArgs e)
			{
		    this.StartEditing();
            if (e.KeyChar == '\r')
                {
                this.NativeValue = m_typeEditor.Value;
                return;
                }
            // For angle-like properties, a second '.' turns the trailing dots into ':'. Example:
            // text "45." plus '.' becomes "45:" with the caret at the end, and the key is marked
            // handled so no dot is inserted.
            if (e.KeyChar == '.')
                {
                System.Type typeConverter = Bentley.ECObjects.UI.ECPropertyPane.GetTypeConverter(this.m_typeEditor.PropertyValue.Property);
                Bentley.ECObjects.UI.ECPropertyPane.PropertyExtendedType ext = Bentley.ECObjects.UI.ECPropertyPane.GetExtendedType(this.m_typeEditor.PropertyValue.Property);

                // We catch special types that require user to enter "00:00:00" if they want "00:00:00.0000000" in the database.
                IECInstance extTypeAttrib = this.m_typeEditor.PropertyValue.Property.GetCustomAttributes("ExtendType");
                // formatAsAngle is true when an ExtendType attribute exists and TryGetFrom
                // succeeds on it.
                bool formatAsAngleValue;
                bool formatAsAngle = (extTypeAttrib != null) && 
                                    FormatAsAngleAccessor.TryGetFrom(extTypeAttrib, out formatAsAngleValue);

                if (formatAsAngle || 
                    (ext == Bentley.ECObjects.UI.ECPropertyPane.PropertyExtendedType.Degrees) ||
                    (ext == Bentley.ECObjects.UI.ECPropertyPane.PropertyExtendedType.AngleZeroToPlus360) ||
                    (typeConverter == typeof(ECDirectionTypeConverter)) ||
                    (typeConverter == typeof(ECAngleTypeConverter)) ||
                    (typeConverter == typeof(RadiusTypeConverter)) ||
                    (typeConverter.GetCustomAttributes(typeof(AngleTypeConverterAttribute), true).Length > 0)
                    )
                    {
                    // look for the text box among the editor's direct child controls
                    foreach (Object o in m_typeEditor.Controls)
                        {
                        // Only direct children are searched, and the first TextBox found decides;
                        // if its text does not end in '.', the dot is typed normally.
                        TextBox textBox = o as System.Windows.Forms.TextBox;
                        if (textBox != null)
                            {
                            string text = textBox.Text;
                            if (text.Length == 0 || text[text.Length-1] != '.')
                                break;
                            text = text.TrimEnd(".".ToCharArray())+":";
                            textBox.Text = text; 
                            textBox.SelectionStart = textBox.TextLength;
                            e.Handled = true;
                            return;
                            }
                        }
                    }
                }
			}

        /// <summary>
        /// Enter moves focus to the next control in the grid unless PreKeyDown suppressed it; the
        /// flag is reset on every Enter release.
        /// </summary>
        void TypeEditorKeyUp(object sender, KeyEventArgs e)
            {
            if (e.KeyCode == Keys.Return)
                {
                if (!m_enterKeySurpressed)
                    { // only advance the row (and user difficulties) if we are supposed to
                    m_parentGrid.SelectNextControl(this.m_parentGrid.ActiveControl, true, true, true, true);
                    }
                m_enterKeySurpressed = false;
                }
            }

        /// <summary>
        /// Returns false only when there is no lock property or a call is already running. When
        /// locking with non-empty editor text that differs from StringValue, the editor is
        /// validated first; if validation fails, it returns true with the lock state unchanged. It
        /// then sets the icon and the editor's read-only state from the stored value and ends the
        /// typing state.
        /// </summary>
        private bool SetLockedValue(LockedStatus lockValue)
            {
            if (m_lockProperty == null || m_suspendUpdate)
                return false;

            m_suspendUpdate = true;

            try
                {
                if ((lockValue != LockedStatus.Unlocked) && (m_typeEditor.Text.Length > 0) && (this.StringValue != m_typeEditor.Text))
                    {
                    if (!m_typeEditor.Validate()) //-looses focus-
                        { // Validation kept the focus on the editor.
                        // This early return skips the reset below, so m_valueTyped stays set and a
                        // later Validated can try locking again.
                        return true;
                        }
                    if (lockValue != (LockedStatus)m_lockProperty.IntValue)
                        m_lockProperty.IntValue = (int)lockValue;
                    }
                else if (lockValue != (LockedStatus)m_lockProperty.IntValue)
                    m_lockProperty.IntValue = (int)lockValue;
                
                
                // Locked and Unlocked leave the editor writable; Linked and LinkedReadOnly make it
                // read-only and remove it from tab order.
                if (m_lockProperty.IntValue == (int)LockedStatus.Locked)
                    {
                    // if the field is locked, set the icon to a lock
                    m_lock.Image = m_parentGrid.LockImage;
                    m_typeEditor.ReadOnly = false;
                    m_typeEditor.TabStop = true;
                    }
                else if (m_lockProperty.IntValue == (int)LockedStatus.Linked)
                    {
                    // if the field is linked, set the icon to a link
                    m_lock.Image = m_parentGrid.LinkImage;
                    // if the field is linked, then it is readonly
                    m_typeEditor.ReadOnly = true;
                    m_typeEditor.TabStop = false;
                    }
                else if (m_lockProperty.IntValue == (int)LockedStatus.LinkedReadOnly)
                    {
                    // if the field is readonly, make that obvious
                    m_lock.Image = null;
                    m_typeEditor.ReadOnly = true;
                    m_typeEditor.TabStop = false;
                    }
                else
                    {
                    // show blank lock icon if we have a lock property 
                    // so that we're lined up with the uninitialized locked fields
                    if (m_parentGrid.HasLinkClick || (m_lockProperty != null))
                        {
                        m_lock.Image = m_parentGrid.BlankImage;
                        }
                    // otherwise, we have nothing
                    else
                        {
                        m_lock.Image = null;
                        }
                    // if the field is readonly, unreadonly it
                    m_typeEditor.ReadOnly = false;
                    m_typeEditor.TabStop = true;
                    }
                }
             finally
                {
                // Cleared even on early return or exception, so later updates are not blocked for
                // good.
                m_suspendUpdate = false;
                }
            // Ending the typing state lets UpdateValue sync again and keeps Validated from locking
            // a second time.
            m_valueTyped = false;
            if (m_editingTimer != null)
                m_editingTimer.Stop();
            m_typeEditor.Editing = false;
            return true;
            }

        private void ToolClick(object sender, EventArgs e)
            {
            //fire event into the grid
            m_parentGrid.OnToolClick(m_propertyValue.Property.Name);
            }

        /// <summary>
        /// The grid gets the click first and returns true when it handled it. Otherwise the click
        /// toggles Unlocked and Locked, and Linked or LinkedReadOnly rows ignore it.
        /// </summary>
        private void LockClick(object sender, EventArgs e)
			{
            if (m_lockProperty == null || m_parentGrid.OnLinkClick(m_propertyValue.Property.Name))
                return;

			switch ((LockedStatus)m_lockProperty.IntValue)
				{
				case LockedStatus.Unlocked:
				SetLockedValue(LockedStatus.Locked);
				break;

				case LockedStatus.Locked:
				SetLockedValue(LockedStatus.Unlocked);
				break;
				}
			}

        /// <summary>
        /// Asks the grid for each tip just before it shows. An empty string, an icon without an
        /// image, or any other control cancels the popup.
        /// </summary>
        private void ToolTipsPopup(object sender, PopupEventArgs e)
			{
            if (m_tipRecursionLock)
                return;

			m_tipRecursionLock = true;
			try 
				{
				if (e.AssociatedControl == m_lock  &&  m_lock.Image != null)
					{
					string text = m_parentGrid.GetLockToolTip(m_propertyValue.Property.Name);
					if (text == String.Empty)
						{
						e.Cancel = true;
						return;
						}

					m_toolTips.SetToolTip(m_lock, text);
					return;
					}

				if (e.AssociatedControl == m_tool && m_tool.Image != null)
					{
					string text = m_parentGrid.GetToolToolTip(m_propertyValue.Property.Name);
					if (text == String.Empty)
						{
						e.Cancel = true;
						return;
						}

					m_toolTips.SetToolTip(m_tool, text);
					return;
					}

				e.Cancel = true;
				}
			finally
				{
				m_tipRecursionLock = false;
				}
			}

            /// <summary>
            /// This class provides access to the updating value flag in the base RowTypeEditorControl and allows us to
            /// control whether we update the control by Escape key, Tab presses, or Validation.
            /// </summary>
            private class LPGRECTypeEditorControl : MouseTransparentECTypeEditorControl
                {
                /// <summary>
                /// Mirrors the row's typing window; every write is also copied into the base
                /// class's updating flag.
                /// </summary>
                private bool m_editing;
                /// <summary>
                /// Static, so the lookup is shared by all editors; it stays null and is looked up
                /// again on each call while the field cannot be found.
                /// </summary>
                private static FieldInfo s_baseUpdating;

                public LPGRECTypeEditorControl()
                    {
                    }

                // The base class keeps its updating flag private, so SetBaseUpdating
                // sets the m_updatingValue field through reflection.
                private void SetBaseUpdating(bool value)
                    {
                    if (s_baseUpdating == null)
                        {
                        // GetType returns the runtime type, so this walks three levels up from
                        // LPGRECTypeEditorControl to the class that declares the field.
                        MemberInfo[] memberInfo = base.GetType().BaseType.BaseType.BaseType.GetMember("m_updatingValue", // RowTypeEditorControl
                                                                                                        MemberTypes.Field, 
                                                                                                        BindingFlags.Instance | BindingFlags.NonPublic);

                        if (memberInfo != null && memberInfo.Length > 0)
                            s_baseUpdating = memberInfo[0] as FieldInfo;
                        }

                    if (s_baseUpdating != null)
                        s_baseUpdating.SetValue(this, value);
                    }

                /// <summary>
                /// While true the base control treats itself as updating, which is how typed text
                /// is kept from being overwritten.
                /// </summary>
                public bool Editing
                    {
                    get
                        {
                        return m_editing;
                        }
                    set
                        {
                        m_editing = value;
                        SetBaseUpdating(m_editing);
                        }
                    }

                /// <summary>
                /// Enter clears the base flag before the base class handles the key.
                /// </summary>
                protected override void OnKeyDown(KeyEventArgs e)
                    {
                    if (e.KeyCode == Keys.Return)
                        {
                        SetBaseUpdating(false);
                        }
                    base.OnKeyDown(e);
                    }

                /// <summary>
                /// The mask also matches other keys that share Tab's bits, so the XOR picks Tab
                /// alone (forward) or Shift+Tab (backward). For example Keys.I (0x49) passes the
                /// mask, but its XOR is 0x40, so next stays null and nothing happens. When focus
                /// would stay inside this editor, the flag is cleared and the container validated.
                /// </summary>
                protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
                    {
                    if ((keyData & Keys.Tab) == Keys.Tab)
                        {
                        Control next = null;
                        if ((keyData ^ Keys.Tab) == Keys.Shift)
                            {
                            next = base.GetNextControl(TextBox, false);
                            }
                        else if ((keyData ^ Keys.Tab) == Keys.None)
                            {
                            next = base.GetNextControl(TextBox, true);
                            }

                        if (next != null)
                            {
                            if (this == next || next.Parent == this)
                                {
                                SetBaseUpdating(false);
                                (GetContainerControl() as ContainerControl).Validate(false);
                                }
                            }
                        }
                    return base.ProcessCmdKey(ref msg, keyData);
                    }

                /// <summary>
                /// Clears the base flag before the base class validates.
                /// </summary>
                protected override void OnValidating(System.ComponentModel.CancelEventArgs e)
                    {
                    SetBaseUpdating(false);
                    base.OnValidating(e);
                    }
                }

        }
    }
