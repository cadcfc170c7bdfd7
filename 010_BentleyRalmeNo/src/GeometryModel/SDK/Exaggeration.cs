/*
 * Two Windows Forms panels bind their controls to one view through a view index, and a static
 * class passes view-mode requests straight through to CifGeometryModel. Each panel starts with
 * index -1, meaning no view, and reads the view's current settings once ViewIndex is set to an
 * index that resolves to view info. User edits are written to that view: a chosen or typed
 * exaggeration, two display-filter checkboxes, or a typed scale interval. After each write, the
 * same fixed sequence validates display caches, updates the viewport and redraws the view. With no
 * bound view, edits change only the controls.
 */
using System;
using System.Windows.Forms;
using Bentley.Cif.SDK;
using Bentley.Cif.GeometryModel.SDK;
using Bentley.DgnPlatformNET;

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// The Common panel for exaggeration settings
    /// </summary>
	public sealed partial class ExaggerationSettingsCommonPanel : System.Windows.Forms.TableLayoutPanel
    {
        /// <summary>
        /// Editable combo box holding the exaggeration factor; its Text is both what is shown from
        /// the view and what is parsed when writing back.
        /// </summary>
        ComboBox m_exaggerationBox;

		/// <summary>
		/// Index of the bound view, -1 when none; GetViewInfo turns -1 into null, so every model
		/// read and write is skipped.
		/// </summary>
		int m_viewIndex;

		private unsafe void CreateControls()
        {
            m_exaggerationBox = new ComboBox();
            // DropDown style lets the user type a factor that is not in the list, which the Enter
            // handler picks up.
            m_exaggerationBox.DropDownStyle = ComboBoxStyle.DropDown;

            FillExaggerationValues();

            // The constructor sets the index to -1 before calling here, so at construction this
            // read is skipped and the current factor appears only once ViewIndex is assigned.
            if (null != GetViewInfo())
            {
                double exaggeration = CifGeometryModel.GetExaggeration(GetViewInfo());
                m_exaggerationBox.Text = exaggeration.ToString();
            }

            // Subscribed after the initial Text assignment, so loading the current value cannot
            // trigger a write back to the view.
            m_exaggerationBox.SelectedValueChanged += OnExaggerationChanged;
            m_exaggerationBox.KeyDown += new KeyEventHandler(OnExaggerationBoxKeyDown);

			this.SuspendLayout();
			Controls.Add(m_exaggerationBox);

			// Every child gets margins of 2 left, 1 top, 2 right and 1 bottom pixels; the batch
			// runs between SuspendLayout and ResumeLayout so layout is applied once.
			foreach (Control ctl in this.Controls)
				ctl.Margin = new Padding(2, 1, 2, 1);
			this.ResumeLayout();
		}

        private void OnExaggerationBoxKeyDown(Object sender, KeyEventArgs e)
        {
            double typed;
            // Enter commits only text that parses as a double; typing "abc" and pressing Enter
            // does nothing.
            if (e.KeyCode == Keys.Enter && Double.TryParse(m_exaggerationBox.Text, out typed))
                OnExaggerationChanged(sender, e);
        }

        /// <summary>
        /// Writes the chosen exaggeration to the bound view and redraws it. The handler fires on
        /// selection changes, and on typed text when Enter is pressed.
        /// </summary>
        unsafe void OnExaggerationChanged(Object sender, EventArgs args)
        {
            double exaggeration = Convert.ToDouble(m_exaggerationBox.Text);

            if (null != GetViewInfo())
            {
                CifGeometryModel.SetExaggeration(GetViewInfo(), exaggeration);
                // Caches are validated after the setting change and again after the viewport
                // update, before the final UpdateView; viewport and view are both found by the
                // number GetViewNumber returns, within the active view set.
                CifGeometryModel.ValidateAllDisplayCaches();

                CifGeometryModel.UpdateViewport(CifGeometryModel.GetViewport(CifGeometryModel.GetActiveViewSet(), CifGeometryModel.GetViewNumber(GetViewInfo())), true, true);
                CifGeometryModel.ValidateAllDisplayCaches();

                CifGeometryModel.UpdateView(CifGeometryModel.GetActiveViewSet(), CifGeometryModel.GetViewNumber(GetViewInfo()), false, Bentley.DgnPlatform.DgnDrawMode.DRAW_MODE_Normal, 0, true, false, false, true);
            }
        }

        private unsafe Bentley.DgnPlatform.ViewInfo* GetViewInfo()
        {
            int viewIndex = this.ViewIndex;
            // Null for index -1, otherwise whatever the model returns for that index, which may
            // itself be null; every caller tests the result first.
            return viewIndex == -1 ? null : CifGeometryModel.GetViewInfo(viewIndex);
        }

        /// <summary>
        /// ExaggerationSettingsCommonPanel constructor to create exaggerationsettings controls
        /// </summary>
        public unsafe ExaggerationSettingsCommonPanel() :
            base()
		{
			
            // Two rows and two columns; the single combo box lands in the first cell.
            this.RowCount = 2;
			this.ColumnCount = 2;
	
			// Spacing comes only from the child margins set in CreateControls.
			this.Padding = new System.Windows.Forms.Padding(0);
			this.Margin = new System.Windows.Forms.Padding(0);

			// Must be set before CreateControls, which looks the view up through this index.
			this.m_viewIndex = -1;

			CreateControls();
		}

        public unsafe int ViewIndex
		{
			get { return this.m_viewIndex; }
			set
			{
				// Stored first because GetViewInfo reads it back through the getter. For a
				// resolved view the list is refilled and the Text replaced, e.g. a factor of 2.0
				// shows as "2"; an unresolved index, including -1, leaves the box as it was.
				this.m_viewIndex = value;
				if (null != this.GetViewInfo())
				{
					FillExaggerationValues();
                    double exaggeration = CifGeometryModel.GetExaggeration(GetViewInfo());
                    m_exaggerationBox.Text = exaggeration.ToString();
                }
			}
		}
	}

    /// <summary>
    /// Enable the Horizontal Geometry Info Panel
    /// </summary>
    public sealed class HorizontalGeomInfoCommonPanel : System.Windows.Forms.TableLayoutPanel
    {
        /// <summary>
        /// The two checkboxes mirror the view's geometry and plan scale display filters; the text
        /// box holds the plan scale filter interval, applied only on Enter.
        /// </summary>
        private CheckBox m_horizontalGeomInfoCheckbox;
        private CheckBox m_filteredHorizontalScaleCheckbox;
        private TextBox m_scaleIntervalTextbox;
        private Label m_scaleIntervalLabel;

        int m_viewIndex;

        /// <summary>
        /// Creates the controls of the horizontal geometry info panel
        /// </summary>
        private unsafe void CreateControls(string geomInfoCheckBoxLabel, string scaleCheckBoxLabel, string scaleIntervalLabel)
        {
            m_horizontalGeomInfoCheckbox = new CheckBox();
            m_horizontalGeomInfoCheckbox.Width = 250;
            m_horizontalGeomInfoCheckbox.Text = geomInfoCheckBoxLabel;

            m_filteredHorizontalScaleCheckbox = new CheckBox();
            m_filteredHorizontalScaleCheckbox.Width = 250;
            m_filteredHorizontalScaleCheckbox.Text = scaleCheckBoxLabel;

            m_scaleIntervalTextbox = new TextBox();

            m_scaleIntervalLabel = new Label();
            m_scaleIntervalLabel.Text = scaleIntervalLabel;
            m_scaleIntervalLabel.Width = 150;

            // Also skipped at construction because the index is still -1; view values arrive
            // through the ViewIndex setter.
            if (null != GetViewInfo())
            {
                m_horizontalGeomInfoCheckbox.Checked = CifGeometryModel.GetDisplayGeometryFilters(GetViewInfo());
                m_filteredHorizontalScaleCheckbox.Checked = CifGeometryModel.GetDisplayPlanScaleFilters(GetViewInfo());
                // Convert.ToString formats with the current culture, matching the culture-based
                // Double.TryParse in the Enter handler.
                m_scaleIntervalTextbox.Text = Convert.ToString(CifGeometryModel.GetPlanScaleFilterInterval(GetViewInfo()));
            }

            // Attached after the initial values, so loading here writes nothing back; later
            // assignments in ViewIndex do fire them.
            m_horizontalGeomInfoCheckbox.CheckedChanged += OnHorizontalGeomInfoCheckBoxChanged;
            m_filteredHorizontalScaleCheckbox.CheckedChanged += OnFilteredHorizontalScaleCheckBoxChanged;
            m_scaleIntervalTextbox.KeyDown += new KeyEventHandler(OnScaleIntervalTextBoxKeyDown);

            this.SuspendLayout();
            // With two columns the controls fill cells in add order: geometry checkbox and
            // interval label on the first row, scale checkbox and interval text box on the second.
            Controls.Add(m_horizontalGeomInfoCheckbox);
            Controls.Add(m_scaleIntervalLabel);
            Controls.Add(m_filteredHorizontalScaleCheckbox);
            Controls.Add(m_scaleIntervalTextbox);

            foreach (Control ctl in this.Controls)
                ctl.Margin = new Padding(2, 1, 2, 1);
            this.ResumeLayout();
        }

        unsafe void OnHorizontalGeomInfoCheckBoxChanged(Object sender, EventArgs args)
        {
            // Convert.ToBoolean on a bool returns it unchanged.
            bool displayGeometryFilter = Convert.ToBoolean(m_horizontalGeomInfoCheckbox.Checked);

            if (null != GetViewInfo())
            {
                // Writes the flag, then runs the same cache, viewport and view refresh sequence as
                // the exaggeration handler.
                CifGeometryModel.SetDisplayGeometryFilters(GetViewInfo(), displayGeometryFilter);
                CifGeometryModel.ValidateAllDisplayCaches();

                CifGeometryModel.UpdateViewport(CifGeometryModel.GetViewport(CifGeometryModel.GetActiveViewSet(), CifGeometryModel.GetViewNumber(GetViewInfo())), true, true);
                CifGeometryModel.ValidateAllDisplayCaches();

                CifGeometryModel.UpdateView(CifGeometryModel.GetActiveViewSet(), CifGeometryModel.GetViewNumber(GetViewInfo()), false, Bentley.DgnPlatform.DgnDrawMode.DRAW_MODE_Normal, 0, true, false, false, true);
            }
        }

        unsafe void OnFilteredHorizontalScaleCheckBoxChanged(Object sender, EventArgs args)
        {
            bool displayScaleFilter = Convert.ToBoolean(m_filteredHorizontalScaleCheckbox.Checked);

            if (null != GetViewInfo())
            {
                CifGeometryModel.SetDisplayPlanScaleFilters(GetViewInfo(), displayScaleFilter);
                CifGeometryModel.ValidateAllDisplayCaches();

                CifGeometryModel.UpdateViewport(CifGeometryModel.GetViewport(CifGeometryModel.GetActiveViewSet(), CifGeometryModel.GetViewNumber(GetViewInfo())), true, true);
                CifGeometryModel.ValidateAllDisplayCaches();

                CifGeometryModel.UpdateView(CifGeometryModel.GetActiveViewSet(), CifGeometryModel.GetViewNumber(GetViewInfo()), false, Bentley.DgnPlatform.DgnDrawMode.DRAW_MODE_Normal, 0, true, false, false, true);
            }
        }

        unsafe void OnScaleIntervalTextBoxKeyDown(Object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Enter)
            {
                double scaleInterval;
                // Text that does not parse, such as an empty box, is ignored and the view keeps
                // its interval; "25" is written as 25.0.
                if (!Double.TryParse(m_scaleIntervalTextbox.Text, out scaleInterval))
                    return;

                if (null != GetViewInfo())
                {
                    CifGeometryModel.SetPlanScaleFilterInterval(GetViewInfo(), scaleInterval);
                    CifGeometryModel.ValidateAllDisplayCaches();

                    CifGeometryModel.UpdateViewport(CifGeometryModel.GetViewport(CifGeometryModel.GetActiveViewSet(), CifGeometryModel.GetViewNumber(GetViewInfo())), true, true);
                    CifGeometryModel.ValidateAllDisplayCaches();

                    CifGeometryModel.UpdateView(CifGeometryModel.GetActiveViewSet(), CifGeometryModel.GetViewNumber(GetViewInfo()), false, Bentley.DgnPlatform.DgnDrawMode.DRAW_MODE_Normal, 0, true, false, false, true);
                }
            }
        }

        private unsafe Bentley.DgnPlatform.ViewInfo* GetViewInfo()
        {
            int viewIndex = this.ViewIndex;
            if (viewIndex == -1)
                return null;

            return CifGeometryModel.GetViewInfo(viewIndex);
        }

        /// <summary>
        /// Constructor
        /// </summary>
        public unsafe HorizontalGeomInfoCommonPanel(string geomInfoCheckBoxLabel, string scaleCheckBoxLabel, string scaleIntervalLabel) :
            base()
        {

            // Only the column count is set; the panel adds rows as the four controls are placed.
            this.ColumnCount = 2;

            this.Padding = new System.Windows.Forms.Padding(0);
            this.Margin = new System.Windows.Forms.Padding(0);

            this.m_viewIndex = -1;
            CreateControls(geomInfoCheckBoxLabel, scaleCheckBoxLabel, scaleIntervalLabel);
        }

        public unsafe int ViewIndex
        {
            get { return m_viewIndex; }
            set
            {
                m_viewIndex = value;
                if (null != GetViewInfo())
                {
                    // Assigning Checked fires CheckedChanged when the value differs, so switching
                    // to a view with other filter settings writes the just-read value back to that
                    // view and redraws it; the text box has no handler on text change.
                    m_horizontalGeomInfoCheckbox.Checked = CifGeometryModel.GetDisplayGeometryFilters(GetViewInfo());
                    m_filteredHorizontalScaleCheckbox.Checked = CifGeometryModel.GetDisplayPlanScaleFilters(GetViewInfo());
                    m_scaleIntervalTextbox.Text = Convert.ToString(CifGeometryModel.GetPlanScaleFilterInterval(GetViewInfo()));
                }
            }
        }
    }

    /// <summary>
    /// Static pass-through to CifGeometryModel for initialising exaggerated views and switching a
    /// view's mode; each method forwards its arguments unchanged and returns nothing.
    /// </summary>
    public class ExaggerratedViewManager
    {
        public static void Initialize()
        {
            CifGeometryModel.InitializeExaggerratedViews();
        }

        public static void SetViewToSection(int viewIndex)
        {
            CifGeometryModel.SetViewToSection(viewIndex);
        }

        public static void SetViewToSuperElevation(int viewIndex)
        {
            CifGeometryModel.SetViewToSuperElevation(viewIndex);
        }

        public static void SetViewToLinearAssociatedSpace(int viewIndex, UInt16 derivedSpaceHandlerId)
        {
            // The handler id is forwarded as the unsigned 16-bit value received.
            CifGeometryModel.SetViewToLinearAssociatedSpace(viewIndex, derivedSpaceHandlerId);
        }

        public static void SetViewToSchema(int viewIndex)
        {
            CifGeometryModel.SetViewToSchema(viewIndex);
        }
    }
}
