/*
 * Shows a column chooser for a DataGridView as an owner-drawn popup, with all drawing, hit testing
 * and checked state delegated to a MenuControl. Initialize loads one entry per grid column, sizes
 * the control to the measured menu and starts a hover-polling timer. Mouse moves and timer ticks
 * redraw only when the menu's hit test reports a change. A click either runs a menu command (save,
 * check all, select defaults) or toggles one row, then raises the matching event so subscribers
 * can update the grid.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace SheetSetOrganizerCore
{
    public class UserControlMenu : UserControl
    {
        /// <summary>
        /// Raised for a single row toggle with the row's index and its new checked state.
        /// </summary>
        public delegate void CheckedChanged(int iIndex, bool bChecked);

        public event CheckedChanged CheckedChangedEvent;
        public EventHandler SaveEvent;
        public EventHandler CheckAllEvent;
        public EventHandler CheckNoneEvent;

        /// <summary>
        /// Stays null until Initialize runs; the paint, mouse and timer handlers dereference it, so
        /// Initialize must come first.
        /// </summary>
        private MenuControl m_pMenuControl = null;
        private System.ComponentModel.IContainer components = null;
        private Timer timer1;

        public UserControlMenu()
        {
            InitializeComponent();
        }

        private void buttonDone_Click(object sender, EventArgs e)
        {
            Parent.Focus();
        }

        public virtual void OnCheckedChanged(int iIndex, bool bChecked)
        {
            if (CheckedChangedEvent != null)
            {
                CheckedChangedEvent(iIndex, bChecked);
            }
        }

        public virtual void OnSave()
        {
            if (SaveEvent != null)
            {
                SaveEvent(this, EventArgs.Empty);
            }
        }

        public virtual void OnCheckAll()
        {
            if (CheckAllEvent != null)
            {
                CheckAllEvent(this, EventArgs.Empty);
            }
        }

        public virtual void OnSelectDefault()
        {
            // Select-default clicks are raised through CheckNoneEvent.
            if (CheckNoneEvent != null)
            {
                CheckNoneEvent(this, EventArgs.Empty);
            }
        }

        public void Initialize(DataGridView pDataGridView)
        {
            m_pMenuControl = new MenuControl();
            // Each entry is seeded from the column's current Visible flag, so the menu opens
            // matching the grid.
            foreach (DataGridViewColumn column in pDataGridView.Columns)
            {
                m_pMenuControl.Add(column.Name, column.HeaderText, column.Visible);
            }

            // The menu measures itself with this control's Graphics, and the control then takes on
            // the computed size.
            m_pMenuControl.Prepare(CreateGraphics());

            Width = m_pMenuControl.Width;
            Height = m_pMenuControl.Height;

            timer1.Enabled = true;
            mainForm.dataGridViewSheets.ClearSelection();
        }

        private void UserControlMenu_Paint(object sender, PaintEventArgs e)
        {
            m_pMenuControl.Draw(e.Graphics);
        }

        private void UserControlMenu_MouseMove(object sender, MouseEventArgs e)
        {
            if (m_pMenuControl.HitTestMouseMove(e.X, e.Y))
            {
                m_pMenuControl.Draw(CreateGraphics());
            }
        }

        private void UserControlMenu_MouseDown(object sender, MouseEventArgs e)
        {
            // The nested branches run only when the press lands on something the menu recognizes.
            if (m_pMenuControl.HitTestMouseDown(e.X, e.Y))
                if (m_pMenuControl.Save)
                {
                    // Subscribers are notified before the menu updates its own state.
                    OnSave();
                    m_pMenuControl.SaveAsDefault(CreateGraphics());
                }
                else if (m_pMenuControl.CheckAll)
                {
                    OnCheckAll();
                    m_pMenuControl.SelectAllColumns(CreateGraphics());
                }
                else if (m_pMenuControl.SelectDefault)
                {
                    OnSelectDefault();
                    m_pMenuControl.SelectDefaultColumns(CreateGraphics());
                }
                else
                {
                    int iIndex = m_pMenuControl.HitIndex;
                    // An index of -1 means the press hit no row, so nothing toggles.
                    if (iIndex != -1)
                    {
                        // The toggle happens first so the event carries the new state.
                        bool bChecked = m_pMenuControl.ChangeChecked(iIndex, CreateGraphics());
                        OnCheckedChanged(iIndex, bChecked);
                    }
                }
        }

        private void timer1_Tick(object sender, EventArgs e)
        {
            // Polling the cursor lets hover highlighting update even when no MouseMove arrives,
            // such as after the cursor leaves the control.
            Point pt = PointToClient(Cursor.Position);
            if (m_pMenuControl.HitTestMouseMove(pt.X, pt.Y))
            {
                m_pMenuControl.Draw(CreateGraphics());
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            timer1 = new Timer(components);
            SuspendLayout();
            timer1.Tick += new EventHandler(timer1_Tick);
            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            Name = "UserControlMenu";
            Size = new Size(150, 222);
            Paint += new PaintEventHandler(UserControlMenu_Paint);
            MouseMove += new MouseEventHandler(UserControlMenu_MouseMove);
            MouseDown += new MouseEventHandler(UserControlMenu_MouseDown);
            ResumeLayout(false);
        }
    }
}
