/*
 * A Windows Forms dialog that edits one RibbonPanelSourceData in place. It has a Title and
 * Description text box and three grids, each over one of the panel's button lists: the panel's own
 * RibbonButtonDataList, the RibbonFlowPanelData list and the RibbonRowPanelData list. The
 * constructor keeps the data object and builds the controls, and the Load handler then points the
 * four binding sources at the live data in place of their design-time types. Double-click or Edit
 * opens a ButtonForm on the selected row, and Add builds a new ButtonData that is appended only if
 * ButtonForm returns OK. After an edit or add through the buttons, the grid's binding source is
 * cleared and reassigned so the grid re-reads its list.
 */
using TalleRio.Data_Classes;

namespace ObreRo.Forms;

/// <summary>
///     The form to edit the information for a sub panel.  Provides tabular access to the ribbon panel buttons, the
///     main panel buttons, and the slide out panel buttons.
/// </summary>
public class SubPanelForm : Form
{
    /// <summary>
    ///     A reference to the configuration data supplied to the ribbon collections.
    /// </summary>
    private readonly RibbonPanelSourceData _ribbonPanelSourceData;

    /// <summary>
    /// Each column's DataPropertyName in InitializeComponent maps it to a ButtonData property
    /// (Text, CommandType, CommandParameter, Image or LargeImage, HelpSource); AutoGenerateColumns
    /// is false on every grid, so only these columns appear.
    /// </summary>
    private          DataGridViewTextBoxColumn        dataGridViewSlideOutPanelButtonsTextBoxColumnText;
    private          DataGridViewTextBoxColumn        dataGridViewSlideOutPanelButtonsTextBoxColumnCommandType;
    private          DataGridViewTextBoxColumn        dataGridViewSlideOutPanelButtonsTextBoxColumnCommandParameter;
    private          DataGridViewTextBoxColumn        dataGridViewSlideOutPanelButtonsTextBoxColumnImage;
    private          DataGridViewTextBoxColumn        dataGridViewSlideOutPanelButtonsTextBoxColumnHelpSource;
    /// <summary>
    /// Bound in BindDataSources to RibbonRowPanelData.RibbonButtonDataList and shown by
    /// dataGridViewSlideOutPanelButtons.
    /// </summary>
    private          BindingSource                    bindingSourceSlideOutPanelButtonData;
    private          DataGridViewTextBoxColumn        dataGridViewMainPanelButtonsTextBoxColumnButtonText;
    private          DataGridViewTextBoxColumn        dataGridViewMainPanelButtonsTextBoxColumnCommandType;
    private          DataGridViewTextBoxColumn        dataGridViewMainPanelButtonsTextBoxColumnCommandParameter;
    private          DataGridViewTextBoxColumn        dataGridViewMainPanelButtonsTextBoxColumnImage;
    private          DataGridViewTextBoxColumn        dataGridViewMainPanelButtonsTextBoxColumnHelpSource;
    /// <summary>
    /// Bound to RibbonFlowPanelData.RibbonButtonDataList and shown by dataGridViewMainPanelButtons,
    /// whose label reads "Sub-Panel Buttons".
    /// </summary>
    private          BindingSource                    bindingSourceMainPanelButtonData;
    /// <summary>
    /// These columns belong to dataGridViewPanelButtons, labelled "Panel Buttons", and the image
    /// column binds LargeImage where the other two grids bind Image.
    /// </summary>
    private          DataGridViewTextBoxColumn        dataGridViewSubPanelButtonsTextBoxColumnText;
    private          DataGridViewTextBoxColumn        dataGridViewSubPanelButtonsTextBoxColumnCommandType;
    private          DataGridViewTextBoxColumn        dataGridViewSubPanelButtonsTextBoxColumnCommandParameter;
    private          DataGridViewTextBoxColumn        dataGridViewSubPanelButtonsTextBoxColumnLargeImage;
    private          DataGridViewTextBoxColumn        dataGridViewSubPanelButtonsTextBoxColumnHelpSource;
    /// <summary>
    /// Bound to the panel's own RibbonButtonDataList and shown by dataGridViewPanelButtons.
    /// </summary>
    private          BindingSource                    bindingSourceSubPanelButtonData;
    /// <summary>
    /// Feeds textBox1 (Title) and textBox2 (Description) through the data bindings set up in
    /// InitializeComponent.
    /// </summary>
    private          BindingSource                    bindingSourceRibbonPanelSourceData;
    #pragma warning disable CS8618
    /// <summary>
    /// CS8618 is suppressed because the non-nullable control fields are assigned inside
    /// InitializeComponent, and the compiler's null analysis does not follow that call.
    /// </summary>
    public SubPanelForm(RibbonPanelSourceData ribbonPanelSourceData)
    #pragma warning restore CS8618
    {
        // Edits made through the bindings and the ButtonForm dialogs are applied to this object.
        _ribbonPanelSourceData = ribbonPanelSourceData;
        // After this call the binding sources hold only design-time types, so the grids have
        // columns but no rows until Load runs.
        InitializeComponent();
    }

    /// <summary>
    ///     The action for loading up the form.  Binds the ribbon collection data to the form dialog controls.
    /// </summary>
    /// <param name="sender">
    ///     The form.
    /// </param>
    /// <param name="e">
    ///     The event parameters.
    /// </param>
    private void SubPanelForm_Load(object sender, EventArgs e)
    {
        // Runs when the form is first shown; binding happens here, after the controls exist.
        BindDataSources();
    }

    /// <summary>
    ///     Wires up the ribbon panel and ribbon button collections from the selected ribbon row to the dialog
    ///     controls on the form.
    /// </summary>
    private void BindDataSources()
    {
        // The two text boxes bind Title and Description through this source, so their edits are
        // written to _ribbonPanelSourceData.
        bindingSourceRibbonPanelSourceData.DataSource     = _ribbonPanelSourceData;
        bindingSourceSubPanelButtonData.DataSource        = _ribbonPanelSourceData.RibbonButtonDataList;
        // RibbonFlowPanelData and RibbonRowPanelData are read directly, so both must be non-null
        // when the form loads.
        bindingSourceMainPanelButtonData.DataSource       = _ribbonPanelSourceData.RibbonFlowPanelData.RibbonButtonDataList;
        bindingSourceSlideOutPanelButtonData.DataSource   = _ribbonPanelSourceData.RibbonRowPanelData.RibbonButtonDataList;
    }

    /// <summary>
    ///     When one of the data grid view controls on the form is clicked, this method is called
    ///     to edit a ribbon button's content.
    /// </summary>
    /// <param name="sender">
    ///     The data grid the ribbon button is in.
    /// </param>
    private void EditRibbonButton(object sender)
    {
        // The sender must be a DataGridView; the Edit button handlers pass their grid field
        // because their own sender is the button.
        var dataGridView = (DataGridView)sender;

        // No selected row, for example on an empty list, means nothing opens.
        if (dataGridView.CurrentRow == null)
            return;

        if (dataGridView.CurrentRow.DataBoundItem == null)
            return;

        // The grid's Name goes to ButtonForm; the Add handlers pass the same names as literals, so
        // ButtonForm sees one name per grid whether adding or editing.
        var controlName      = dataGridView.Name;
        // DataBoundItem is the list element behind the selected row, cast to ButtonData.
        var ribbonButtonData = (ButtonData)dataGridView.CurrentRow.DataBoundItem;
        var buttonForm       = new ButtonForm(controlName, ribbonButtonData);

        // The dialog result is not checked here, unlike in the Add handlers.
        buttonForm.ShowDialog();
    }

    #region event handlers

    /// <summary>
    ///     Handles the datagrid view's double click event.
    /// </summary>
    /// <param name="sender">
    ///     The datagrid view.
    /// </param>
    /// <param name="e">
    ///     The event parameters.
    /// </param>
    private void dataGridViewPanelButtons_DoubleClick(object sender, EventArgs e)
    {
        // The double-click path only opens the editor and does not rebind, unlike the Edit button
        // for the same grid.
        EditRibbonButton(sender);
    }

    /// <summary>
    ///     Handles the datagrid view's double click event.
    /// </summary>
    /// <param name="sender">
    ///     The datagrid view.
    /// </param>
    /// <param name="e">
    ///     The event parameters.
    /// </param>
    private void dataGridViewMainPanelButtons_DoubleClick(object sender, EventArgs e)
    {
        // Same flow as the other double-click handlers, for the grid bound to RibbonFlowPanelData.
        EditRibbonButton(sender);
    }

    /// <summary>
    ///     Handles the datagrid view's double click event.
    /// </summary>
    /// <param name="sender">
    ///     The datagrid view.
    /// </param>
    /// <param name="e">
    ///     The event parameters.
    /// </param>
    private void dataGridViewSlideOutPanelButtons_DoubleClick(object sender, EventArgs e)
    {
        // Same flow, for the grid bound to RibbonRowPanelData.
        EditRibbonButton(sender);
    }

    /// <summary>
    ///     Handles the edit button for the datagrid view.  Opens the button form.
    /// </summary>
    /// <param name="sender">
    ///     The button.
    /// </param>
    /// <param name="e">
    ///     The event parameters.
    /// </param>
    private void btnEditRibbonButton_Click(object sender, EventArgs e)
    {
        // The grid is passed explicitly, since sender here is the Edit button.
        EditRibbonButton(dataGridViewPanelButtons);
        // Setting DataSource to null and back makes the binding source drop and re-read the list,
        // so the grid shows values changed in ButtonForm.
        bindingSourceSubPanelButtonData.DataSource = null;
        bindingSourceSubPanelButtonData.DataSource = _ribbonPanelSourceData.RibbonButtonDataList;
        // Repaints the grid after the rebind.
        dataGridViewPanelButtons.Refresh();
    }

    /// <summary>
    ///     Handles the edit button for the datagrid view.  Opens the button form.
    /// </summary>
    /// <param name="sender">
    ///     The button.
    /// </param>
    /// <param name="e">
    ///     The event parameters.
    /// </param>
    private void btnEditPanelButton_Click(object sender, EventArgs e)
    {
        // Same edit-then-rebind sequence as btnEditRibbonButton_Click, for the RibbonFlowPanelData
        // list.
        EditRibbonButton(dataGridViewMainPanelButtons);
        bindingSourceMainPanelButtonData.DataSource = null;
        bindingSourceMainPanelButtonData.DataSource = _ribbonPanelSourceData.RibbonFlowPanelData.RibbonButtonDataList;
        dataGridViewMainPanelButtons.Refresh();
    }

    /// <summary>
    ///     Handles the edit button for the datagrid view.  Opens the button form.
    /// </summary>
    /// <param name="sender">
    ///     The button.
    /// </param>
    /// <param name="e">
    ///     The event parameters.
    /// </param>
    private void btnEditSlideOutButton_Click(object sender, EventArgs e)
    {
        // Same edit-then-rebind sequence, for the RibbonRowPanelData list.
        EditRibbonButton(dataGridViewSlideOutPanelButtons);
        bindingSourceSlideOutPanelButtonData.DataSource = null;
        bindingSourceSlideOutPanelButtonData.DataSource = _ribbonPanelSourceData.RibbonRowPanelData.RibbonButtonDataList;
        dataGridViewSlideOutPanelButtons.Refresh();
    }

    /// <summary>
    ///     Handles the add button for the datagrid view.  Creates a new ribbon button, adds it to the collection,
    ///     opens the button form, and then refreshes the datagrid view.
    /// </summary>
    /// <param name="sender">
    ///     The button.
    /// </param>
    /// <param name="e">
    ///     The event parameters.
    /// </param>
    private void btnAddRibbonButton_Click(object sender, EventArgs e)
    {
        // Buttons added to the top grid start as Vertical and Large, while the other two grids
        // start new buttons as Horizontal and Standard.
        var ribbonButtonData = new ButtonData
        {
            Orientation = "Vertical",
            Size = "Large"
        };

        var buttonForm = new ButtonForm("dataGridViewPanelButtons", ribbonButtonData);
        // The new object is not in any list yet, so a result other than OK just drops it.
        var myResult   = buttonForm.ShowDialog();

        if (myResult == DialogResult.OK)
        {
            // Appended at the end, so the new button becomes the last row after the rebind.
            _ribbonPanelSourceData.RibbonButtonDataList.Add(ribbonButtonData);
            bindingSourceSubPanelButtonData.DataSource = null;
            bindingSourceSubPanelButtonData.DataSource = _ribbonPanelSourceData.RibbonButtonDataList;
            dataGridViewPanelButtons.Refresh();
        }
    }

    /// <summary>
    ///     Handles the add button for the datagrid view.  Creates a new ribbon button, adds it to the collection,
    ///     opens the button form, and then refreshes the datagrid view.
    /// </summary>
    /// <param name="sender">
    ///     The button.
    /// </param>
    /// <param name="e">
    ///     The event parameters.
    /// </param>
    private void btnAddPanelButton_Click(object sender, EventArgs e)
    {
        // Same defaults as btnAddSlideOutButton_Click; only the target list and grid differ.
        var ribbonButtonData = new ButtonData
        {
            Orientation = "Horizontal",
            Size = "Standard"
        };

        var buttonForm = new ButtonForm("dataGridViewMainPanelButtons", ribbonButtonData);
        var myResult   = buttonForm.ShowDialog();

        if (myResult == DialogResult.OK)
        {
            _ribbonPanelSourceData.RibbonFlowPanelData.RibbonButtonDataList.Add(ribbonButtonData);
            bindingSourceMainPanelButtonData.DataSource = null;
            bindingSourceMainPanelButtonData.DataSource = _ribbonPanelSourceData.RibbonFlowPanelData.RibbonButtonDataList;
            dataGridViewMainPanelButtons.Refresh();
        }
    }

    /// <summary>
    ///     Handles the add button for the datagrid view.  Creates a new ribbon button, adds it to the collection,
    ///     opens the button form, and then refreshes the datagrid view.
    /// </summary>
    /// <param name="sender">
    ///     The button.
    /// </param>
    /// <param name="e">
    ///     The event parameters.
    /// </param>
    private void btnAddSlideOutButton_Click(object sender, EventArgs e)
    {
        // Same defaults as btnAddPanelButton_Click, for the RibbonRowPanelData list.
        var ribbonButtonData = new ButtonData
        {
            Orientation = "Horizontal",
            Size = "Standard"
        };

        var buttonForm = new ButtonForm("dataGridViewSlideOutPanelButtons", ribbonButtonData);
        var myResult   = buttonForm.ShowDialog();

        if (myResult == DialogResult.OK)
        {
            _ribbonPanelSourceData.RibbonRowPanelData.RibbonButtonDataList.Add(ribbonButtonData);
            bindingSourceSlideOutPanelButtonData.DataSource = null;
            bindingSourceSlideOutPanelButtonData.DataSource = _ribbonPanelSourceData.RibbonRowPanelData.RibbonButtonDataList;
            dataGridViewSlideOutPanelButtons.Refresh();
        }
    }

    /// <summary>
    ///     Handles the OK button on the form.  Closes the form.
    /// </summary>
    /// <param name="sender">
    ///     The button.
    /// </param>
    /// <param name="e">
    ///     The event parameters.
    /// </param>
    private void btnOk_Click(object sender, EventArgs e)
    {
        // OK tells the caller (the tab editor's Add) to keep the panel. Additions and button
        // edits are already in _ribbonPanelSourceData at this point, and text box edits reach it
        // when the text box is validated.
        DialogResult = DialogResult.OK;
        // ShowDialog in the caller then returns the OK result set above.
        Close();
    }

    #endregion
    #region Component Designer generated code

    /// <summary>Required designer variable.</summary>
    private System.ComponentModel.IContainer? components = null;

    /// <summary>
    /// Clean up any resources being used.
    /// </summary>
    /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    protected override void Dispose(bool disposing)
    {
        // components owns the four binding sources, which were created with it, so they are
        // disposed here only when disposing is true.
        if (disposing && components != null)
        {
            components.Dispose();
        }

        // Lets the base Form dispose its controls and window handle.
        base.Dispose(disposing);
    }

    /// <summary>Required method for Designer support - do not modify
    /// the contents of this method with the code editor.</summary>
    private void InitializeComponent()
    {
        this.components = new System.ComponentModel.Container();
        this.dataGridViewPanelButtons = new System.Windows.Forms.DataGridView();
        this.dataGridViewMainPanelButtons = new System.Windows.Forms.DataGridView();
        this.label2 = new System.Windows.Forms.Label();
        this.dataGridViewSlideOutPanelButtons = new System.Windows.Forms.DataGridView();
        this.label3 = new System.Windows.Forms.Label();
        this.btnOk = new System.Windows.Forms.Button();
        this.btnAddRibbonButton = new System.Windows.Forms.Button();
        this.btnAddPanelButton = new System.Windows.Forms.Button();
        this.btnAddSlideOutButton = new System.Windows.Forms.Button();
        this.btnEditRibbonButton = new System.Windows.Forms.Button();
        this.btnEditPanelButton = new System.Windows.Forms.Button();
        this.btnEditSlideOutButton = new System.Windows.Forms.Button();
        this.label1 = new System.Windows.Forms.Label();
        this.dataGridViewSlideOutPanelButtonsTextBoxColumnText = new System.Windows.Forms.DataGridViewTextBoxColumn();
        this.dataGridViewSlideOutPanelButtonsTextBoxColumnCommandType = new System.Windows.Forms.DataGridViewTextBoxColumn();
        this.dataGridViewSlideOutPanelButtonsTextBoxColumnCommandParameter = new System.Windows.Forms.DataGridViewTextBoxColumn();
        this.dataGridViewSlideOutPanelButtonsTextBoxColumnImage = new System.Windows.Forms.DataGridViewTextBoxColumn();
        this.dataGridViewSlideOutPanelButtonsTextBoxColumnHelpSource = new System.Windows.Forms.DataGridViewTextBoxColumn();
        this.bindingSourceSlideOutPanelButtonData = new System.Windows.Forms.BindingSource(this.components);
        this.dataGridViewMainPanelButtonsTextBoxColumnButtonText = new System.Windows.Forms.DataGridViewTextBoxColumn();
        this.dataGridViewMainPanelButtonsTextBoxColumnCommandType = new System.Windows.Forms.DataGridViewTextBoxColumn();
        this.dataGridViewMainPanelButtonsTextBoxColumnCommandParameter = new System.Windows.Forms.DataGridViewTextBoxColumn();
        this.dataGridViewMainPanelButtonsTextBoxColumnImage = new System.Windows.Forms.DataGridViewTextBoxColumn();
        this.dataGridViewMainPanelButtonsTextBoxColumnHelpSource = new System.Windows.Forms.DataGridViewTextBoxColumn();
        this.bindingSourceMainPanelButtonData = new System.Windows.Forms.BindingSource(this.components);
        this.dataGridViewSubPanelButtonsTextBoxColumnText = new System.Windows.Forms.DataGridViewTextBoxColumn();
        this.dataGridViewSubPanelButtonsTextBoxColumnCommandType = new System.Windows.Forms.DataGridViewTextBoxColumn();
        this.dataGridViewSubPanelButtonsTextBoxColumnCommandParameter = new System.Windows.Forms.DataGridViewTextBoxColumn();
        this.dataGridViewSubPanelButtonsTextBoxColumnLargeImage = new System.Windows.Forms.DataGridViewTextBoxColumn();
        this.dataGridViewSubPanelButtonsTextBoxColumnHelpSource = new System.Windows.Forms.DataGridViewTextBoxColumn();
        this.bindingSourceSubPanelButtonData = new System.Windows.Forms.BindingSource(this.components);
        this.textBox1 = new System.Windows.Forms.TextBox();
        this.textBox2 = new System.Windows.Forms.TextBox();
        this.label4 = new System.Windows.Forms.Label();
        this.label5 = new System.Windows.Forms.Label();
        this.bindingSourceRibbonPanelSourceData = new System.Windows.Forms.BindingSource(this.components);
        ((System.ComponentModel.ISupportInitialize)(this.dataGridViewPanelButtons)).BeginInit();
        ((System.ComponentModel.ISupportInitialize)(this.dataGridViewMainPanelButtons)).BeginInit();
        ((System.ComponentModel.ISupportInitialize)(this.dataGridViewSlideOutPanelButtons)).BeginInit();
        ((System.ComponentModel.ISupportInitialize)(this.bindingSourceSlideOutPanelButtonData)).BeginInit();
        ((System.ComponentModel.ISupportInitialize)(this.bindingSourceMainPanelButtonData)).BeginInit();
        ((System.ComponentModel.ISupportInitialize)(this.bindingSourceSubPanelButtonData)).BeginInit();
        ((System.ComponentModel.ISupportInitialize)(this.bindingSourceRibbonPanelSourceData)).BeginInit();
        this.SuspendLayout();
        // 
        // dataGridViewPanelButtons
        // 
        this.dataGridViewPanelButtons.AllowUserToAddRows = false;
        this.dataGridViewPanelButtons.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
        this.dataGridViewPanelButtons.AutoGenerateColumns = false;
        this.dataGridViewPanelButtons.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
        this.dataGridViewPanelButtons.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.dataGridViewSubPanelButtonsTextBoxColumnText,
            this.dataGridViewSubPanelButtonsTextBoxColumnCommandType,
            this.dataGridViewSubPanelButtonsTextBoxColumnCommandParameter,
            this.dataGridViewSubPanelButtonsTextBoxColumnLargeImage,
            this.dataGridViewSubPanelButtonsTextBoxColumnHelpSource});
        this.dataGridViewPanelButtons.DataSource = this.bindingSourceSubPanelButtonData;
        this.dataGridViewPanelButtons.Location = new System.Drawing.Point(12, 75);
        this.dataGridViewPanelButtons.Name = "dataGridViewPanelButtons";
        this.dataGridViewPanelButtons.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
        this.dataGridViewPanelButtons.Size = new System.Drawing.Size(1143, 125);
        this.dataGridViewPanelButtons.TabIndex = 2;
        this.dataGridViewPanelButtons.DoubleClick += new System.EventHandler(this.dataGridViewPanelButtons_DoubleClick);
        // 
        // dataGridViewMainPanelButtons
        // 
        this.dataGridViewMainPanelButtons.AllowUserToAddRows = false;
        this.dataGridViewMainPanelButtons.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
        this.dataGridViewMainPanelButtons.AutoGenerateColumns = false;
        this.dataGridViewMainPanelButtons.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
        this.dataGridViewMainPanelButtons.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.dataGridViewMainPanelButtonsTextBoxColumnButtonText,
            this.dataGridViewMainPanelButtonsTextBoxColumnCommandType,
            this.dataGridViewMainPanelButtonsTextBoxColumnCommandParameter,
            this.dataGridViewMainPanelButtonsTextBoxColumnImage,
            this.dataGridViewMainPanelButtonsTextBoxColumnHelpSource});
        this.dataGridViewMainPanelButtons.DataSource = this.bindingSourceMainPanelButtonData;
        this.dataGridViewMainPanelButtons.Location = new System.Drawing.Point(12, 236);
        this.dataGridViewMainPanelButtons.Name = "dataGridViewMainPanelButtons";
        this.dataGridViewMainPanelButtons.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
        this.dataGridViewMainPanelButtons.Size = new System.Drawing.Size(1143, 200);
        this.dataGridViewMainPanelButtons.TabIndex = 5;
        this.dataGridViewMainPanelButtons.DoubleClick += new System.EventHandler(this.dataGridViewMainPanelButtons_DoubleClick);
        // 
        // label2
        // 
        this.label2.AutoSize = true;
        this.label2.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.5F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
        this.label2.Location = new System.Drawing.Point(12, 216);
        this.label2.Name = "label2";
        this.label2.Size = new System.Drawing.Size(135, 16);
        this.label2.TabIndex = 3;
        this.label2.Text = "Sub-Panel Buttons";
        // 
        // dataGridViewSlideOutPanelButtons
        // 
        this.dataGridViewSlideOutPanelButtons.AllowUserToAddRows = false;
        this.dataGridViewSlideOutPanelButtons.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
        this.dataGridViewSlideOutPanelButtons.AutoGenerateColumns = false;
        this.dataGridViewSlideOutPanelButtons.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
        this.dataGridViewSlideOutPanelButtons.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.dataGridViewSlideOutPanelButtonsTextBoxColumnText,
            this.dataGridViewSlideOutPanelButtonsTextBoxColumnCommandType,
            this.dataGridViewSlideOutPanelButtonsTextBoxColumnCommandParameter,
            this.dataGridViewSlideOutPanelButtonsTextBoxColumnImage,
            this.dataGridViewSlideOutPanelButtonsTextBoxColumnHelpSource});
        this.dataGridViewSlideOutPanelButtons.DataSource = this.bindingSourceSlideOutPanelButtonData;
        this.dataGridViewSlideOutPanelButtons.Location = new System.Drawing.Point(12, 472);
        this.dataGridViewSlideOutPanelButtons.Name = "dataGridViewSlideOutPanelButtons";
        this.dataGridViewSlideOutPanelButtons.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
        this.dataGridViewSlideOutPanelButtons.Size = new System.Drawing.Size(1143, 200);
        this.dataGridViewSlideOutPanelButtons.TabIndex = 8;
        this.dataGridViewSlideOutPanelButtons.DoubleClick += new System.EventHandler(this.dataGridViewSlideOutPanelButtons_DoubleClick);
        // 
        // label3
        // 
        this.label3.AutoSize = true;
        this.label3.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.5F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
        this.label3.Location = new System.Drawing.Point(12, 451);
        this.label3.Name = "label3";
        this.label3.Size = new System.Drawing.Size(171, 16);
        this.label3.TabIndex = 5;
        this.label3.Text = "Slide-Out Panel Buttons";
        // 
        // btnOk
        // 
        this.btnOk.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
        this.btnOk.Location = new System.Drawing.Point(1080, 678);
        this.btnOk.Name = "btnOk";
        this.btnOk.Size = new System.Drawing.Size(75, 23);
        this.btnOk.TabIndex = 11;
        this.btnOk.Text = "OK";
        this.btnOk.UseVisualStyleBackColor = true;
        this.btnOk.Click += new System.EventHandler(this.btnOk_Click);
        // 
        // btnAddRibbonButton
        // 
        this.btnAddRibbonButton.Location = new System.Drawing.Point(586, 206);
        this.btnAddRibbonButton.Name = "btnAddRibbonButton";
        this.btnAddRibbonButton.Size = new System.Drawing.Size(75, 23);
        this.btnAddRibbonButton.TabIndex = 4;
        this.btnAddRibbonButton.Text = "Add";
        this.btnAddRibbonButton.UseVisualStyleBackColor = true;
        this.btnAddRibbonButton.Click += new System.EventHandler(this.btnAddRibbonButton_Click);
        // 
        // btnAddPanelButton
        // 
        this.btnAddPanelButton.Anchor = ((System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Left));
        this.btnAddPanelButton.Location = new System.Drawing.Point(586, 442);
        this.btnAddPanelButton.Name = "btnAddPanelButton";
        this.btnAddPanelButton.Size = new System.Drawing.Size(75, 23);
        this.btnAddPanelButton.TabIndex = 7;
        this.btnAddPanelButton.Text = "Add";
        this.btnAddPanelButton.UseVisualStyleBackColor = true;
        this.btnAddPanelButton.Click += new System.EventHandler(this.btnAddPanelButton_Click);
        // 
        // btnAddSlideOutButton
        // 
        this.btnAddSlideOutButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
        this.btnAddSlideOutButton.Location = new System.Drawing.Point(586, 678);
        this.btnAddSlideOutButton.Name = "btnAddSlideOutButton";
        this.btnAddSlideOutButton.Size = new System.Drawing.Size(75, 23);
        this.btnAddSlideOutButton.TabIndex = 10;
        this.btnAddSlideOutButton.Text = "Add";
        this.btnAddSlideOutButton.UseVisualStyleBackColor = true;
        this.btnAddSlideOutButton.Click += new System.EventHandler(this.btnAddSlideOutButton_Click);
        // 
        // btnEditRibbonButton
        // 
        this.btnEditRibbonButton.Location = new System.Drawing.Point(505, 206);
        this.btnEditRibbonButton.Name = "btnEditRibbonButton";
        this.btnEditRibbonButton.Size = new System.Drawing.Size(75, 23);
        this.btnEditRibbonButton.TabIndex = 3;
        this.btnEditRibbonButton.Text = "Edit";
        this.btnEditRibbonButton.UseVisualStyleBackColor = true;
        this.btnEditRibbonButton.Click += new System.EventHandler(this.btnEditRibbonButton_Click);
        // 
        // btnEditPanelButton
        // 
        this.btnEditPanelButton.Anchor = ((System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Left));
        this.btnEditPanelButton.Location = new System.Drawing.Point(505, 442);
        this.btnEditPanelButton.Name = "btnEditPanelButton";
        this.btnEditPanelButton.Size = new System.Drawing.Size(75, 23);
        this.btnEditPanelButton.TabIndex = 6;
        this.btnEditPanelButton.Text = "Edit";
        this.btnEditPanelButton.UseVisualStyleBackColor = true;
        this.btnEditPanelButton.Click += new System.EventHandler(this.btnEditPanelButton_Click);
        // 
        // btnEditSlideOutButton
        // 
        this.btnEditSlideOutButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
        this.btnEditSlideOutButton.Location = new System.Drawing.Point(505, 678);
        this.btnEditSlideOutButton.Name = "btnEditSlideOutButton";
        this.btnEditSlideOutButton.Size = new System.Drawing.Size(75, 23);
        this.btnEditSlideOutButton.TabIndex = 9;
        this.btnEditSlideOutButton.Text = "Edit";
        this.btnEditSlideOutButton.UseVisualStyleBackColor = true;
        this.btnEditSlideOutButton.Click += new System.EventHandler(this.btnEditSlideOutButton_Click);
        // 
        // label1
        // 
        this.label1.AutoSize = true;
        this.label1.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.5F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
        this.label1.Location = new System.Drawing.Point(12, 56);
        this.label1.Name = "label1";
        this.label1.Size = new System.Drawing.Size(103, 16);
        this.label1.TabIndex = 1;
        this.label1.Text = "Panel Buttons";
        // 
        // dataGridViewSlideOutPanelButtonsTextBoxColumnText
        // 
        this.dataGridViewSlideOutPanelButtonsTextBoxColumnText.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
        this.dataGridViewSlideOutPanelButtonsTextBoxColumnText.DataPropertyName = "Text";
        this.dataGridViewSlideOutPanelButtonsTextBoxColumnText.HeaderText = "Button Text";
        this.dataGridViewSlideOutPanelButtonsTextBoxColumnText.MinimumWidth = 100;
        this.dataGridViewSlideOutPanelButtonsTextBoxColumnText.Name = "dataGridViewSlideOutPanelButtonsTextBoxColumnText";
        // 
        // dataGridViewSlideOutPanelButtonsTextBoxColumnCommandType
        // 
        this.dataGridViewSlideOutPanelButtonsTextBoxColumnCommandType.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
        this.dataGridViewSlideOutPanelButtonsTextBoxColumnCommandType.DataPropertyName = "CommandType";
        this.dataGridViewSlideOutPanelButtonsTextBoxColumnCommandType.HeaderText = "Command Type";
        this.dataGridViewSlideOutPanelButtonsTextBoxColumnCommandType.MinimumWidth = 150;
        this.dataGridViewSlideOutPanelButtonsTextBoxColumnCommandType.Name = "dataGridViewSlideOutPanelButtonsTextBoxColumnCommandType";
        this.dataGridViewSlideOutPanelButtonsTextBoxColumnCommandType.Width = 150;
        // 
        // dataGridViewSlideOutPanelButtonsTextBoxColumnCommandParameter
        // 
        this.dataGridViewSlideOutPanelButtonsTextBoxColumnCommandParameter.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
        this.dataGridViewSlideOutPanelButtonsTextBoxColumnCommandParameter.DataPropertyName = "CommandParameter";
        this.dataGridViewSlideOutPanelButtonsTextBoxColumnCommandParameter.HeaderText = "Command Parameter";
        this.dataGridViewSlideOutPanelButtonsTextBoxColumnCommandParameter.MinimumWidth = 150;
        this.dataGridViewSlideOutPanelButtonsTextBoxColumnCommandParameter.Name = "dataGridViewSlideOutPanelButtonsTextBoxColumnCommandParameter";
        this.dataGridViewSlideOutPanelButtonsTextBoxColumnCommandParameter.Width = 150;
        // 
        // dataGridViewSlideOutPanelButtonsTextBoxColumnImage
        // 
        this.dataGridViewSlideOutPanelButtonsTextBoxColumnImage.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
        this.dataGridViewSlideOutPanelButtonsTextBoxColumnImage.DataPropertyName = "Image";
        this.dataGridViewSlideOutPanelButtonsTextBoxColumnImage.HeaderText = "Image";
        this.dataGridViewSlideOutPanelButtonsTextBoxColumnImage.MinimumWidth = 300;
        this.dataGridViewSlideOutPanelButtonsTextBoxColumnImage.Name = "dataGridViewSlideOutPanelButtonsTextBoxColumnImage";
        this.dataGridViewSlideOutPanelButtonsTextBoxColumnImage.Width = 300;
        // 
        // dataGridViewSlideOutPanelButtonsTextBoxColumnHelpSource
        // 
        this.dataGridViewSlideOutPanelButtonsTextBoxColumnHelpSource.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
        this.dataGridViewSlideOutPanelButtonsTextBoxColumnHelpSource.DataPropertyName = "HelpSource";
        this.dataGridViewSlideOutPanelButtonsTextBoxColumnHelpSource.HeaderText = "Help Source";
        this.dataGridViewSlideOutPanelButtonsTextBoxColumnHelpSource.MinimumWidth = 100;
        this.dataGridViewSlideOutPanelButtonsTextBoxColumnHelpSource.Name = "dataGridViewSlideOutPanelButtonsTextBoxColumnHelpSource";
        // 
        // bindingSourceSlideOutPanelButtonData
        // 
        this.bindingSourceSlideOutPanelButtonData.DataSource = typeof(TalleRio.Data_Classes.ButtonData);
        // 
        // dataGridViewMainPanelButtonsTextBoxColumnButtonText
        // 
        this.dataGridViewMainPanelButtonsTextBoxColumnButtonText.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
        this.dataGridViewMainPanelButtonsTextBoxColumnButtonText.DataPropertyName = "Text";
        this.dataGridViewMainPanelButtonsTextBoxColumnButtonText.HeaderText = "Button Text";
        this.dataGridViewMainPanelButtonsTextBoxColumnButtonText.MinimumWidth = 100;
        this.dataGridViewMainPanelButtonsTextBoxColumnButtonText.Name = "dataGridViewMainPanelButtonsTextBoxColumnButtonText";
        // 
        // dataGridViewMainPanelButtonsTextBoxColumnCommandType
        // 
        this.dataGridViewMainPanelButtonsTextBoxColumnCommandType.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
        this.dataGridViewMainPanelButtonsTextBoxColumnCommandType.DataPropertyName = "CommandType";
        this.dataGridViewMainPanelButtonsTextBoxColumnCommandType.HeaderText = "Command Type";
        this.dataGridViewMainPanelButtonsTextBoxColumnCommandType.MinimumWidth = 150;
        this.dataGridViewMainPanelButtonsTextBoxColumnCommandType.Name = "dataGridViewMainPanelButtonsTextBoxColumnCommandType";
        this.dataGridViewMainPanelButtonsTextBoxColumnCommandType.Width = 150;
        // 
        // dataGridViewMainPanelButtonsTextBoxColumnCommandParameter
        // 
        this.dataGridViewMainPanelButtonsTextBoxColumnCommandParameter.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
        this.dataGridViewMainPanelButtonsTextBoxColumnCommandParameter.DataPropertyName = "CommandParameter";
        this.dataGridViewMainPanelButtonsTextBoxColumnCommandParameter.HeaderText = "Command Parameter";
        this.dataGridViewMainPanelButtonsTextBoxColumnCommandParameter.MinimumWidth = 150;
        this.dataGridViewMainPanelButtonsTextBoxColumnCommandParameter.Name = "dataGridViewMainPanelButtonsTextBoxColumnCommandParameter";
        this.dataGridViewMainPanelButtonsTextBoxColumnCommandParameter.Width = 150;
        // 
        // dataGridViewMainPanelButtonsTextBoxColumnImage
        // 
        this.dataGridViewMainPanelButtonsTextBoxColumnImage.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
        this.dataGridViewMainPanelButtonsTextBoxColumnImage.DataPropertyName = "Image";
        this.dataGridViewMainPanelButtonsTextBoxColumnImage.HeaderText = "Image";
        this.dataGridViewMainPanelButtonsTextBoxColumnImage.MinimumWidth = 300;
        this.dataGridViewMainPanelButtonsTextBoxColumnImage.Name = "dataGridViewMainPanelButtonsTextBoxColumnImage";
        this.dataGridViewMainPanelButtonsTextBoxColumnImage.Width = 300;
        // 
        // dataGridViewMainPanelButtonsTextBoxColumnHelpSource
        // 
        this.dataGridViewMainPanelButtonsTextBoxColumnHelpSource.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
        this.dataGridViewMainPanelButtonsTextBoxColumnHelpSource.DataPropertyName = "HelpSource";
        this.dataGridViewMainPanelButtonsTextBoxColumnHelpSource.HeaderText = "Help Source";
        this.dataGridViewMainPanelButtonsTextBoxColumnHelpSource.MinimumWidth = 100;
        this.dataGridViewMainPanelButtonsTextBoxColumnHelpSource.Name = "dataGridViewMainPanelButtonsTextBoxColumnHelpSource";
        // 
        // bindingSourceMainPanelButtonData
        // 
        this.bindingSourceMainPanelButtonData.DataSource = typeof(TalleRio.Data_Classes.ButtonData);
        // 
        // dataGridViewSubPanelButtonsTextBoxColumnText
        // 
        this.dataGridViewSubPanelButtonsTextBoxColumnText.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
        this.dataGridViewSubPanelButtonsTextBoxColumnText.DataPropertyName = "Text";
        this.dataGridViewSubPanelButtonsTextBoxColumnText.HeaderText = "Button Text";
        this.dataGridViewSubPanelButtonsTextBoxColumnText.MinimumWidth = 100;
        this.dataGridViewSubPanelButtonsTextBoxColumnText.Name = "dataGridViewSubPanelButtonsTextBoxColumnText";
        // 
        // dataGridViewSubPanelButtonsTextBoxColumnCommandType
        // 
        this.dataGridViewSubPanelButtonsTextBoxColumnCommandType.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
        this.dataGridViewSubPanelButtonsTextBoxColumnCommandType.DataPropertyName = "CommandType";
        this.dataGridViewSubPanelButtonsTextBoxColumnCommandType.HeaderText = "Command Type";
        this.dataGridViewSubPanelButtonsTextBoxColumnCommandType.MinimumWidth = 150;
        this.dataGridViewSubPanelButtonsTextBoxColumnCommandType.Name = "dataGridViewSubPanelButtonsTextBoxColumnCommandType";
        this.dataGridViewSubPanelButtonsTextBoxColumnCommandType.Width = 150;
        // 
        // dataGridViewSubPanelButtonsTextBoxColumnCommandParameter
        // 
        this.dataGridViewSubPanelButtonsTextBoxColumnCommandParameter.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
        this.dataGridViewSubPanelButtonsTextBoxColumnCommandParameter.DataPropertyName = "CommandParameter";
        this.dataGridViewSubPanelButtonsTextBoxColumnCommandParameter.HeaderText = "Command Parameter";
        this.dataGridViewSubPanelButtonsTextBoxColumnCommandParameter.MinimumWidth = 150;
        this.dataGridViewSubPanelButtonsTextBoxColumnCommandParameter.Name = "dataGridViewSubPanelButtonsTextBoxColumnCommandParameter";
        this.dataGridViewSubPanelButtonsTextBoxColumnCommandParameter.Width = 150;
        // 
        // dataGridViewSubPanelButtonsTextBoxColumnLargeImage
        // 
        this.dataGridViewSubPanelButtonsTextBoxColumnLargeImage.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
        this.dataGridViewSubPanelButtonsTextBoxColumnLargeImage.DataPropertyName = "LargeImage";
        this.dataGridViewSubPanelButtonsTextBoxColumnLargeImage.HeaderText = "Large Image";
        this.dataGridViewSubPanelButtonsTextBoxColumnLargeImage.MinimumWidth = 300;
        this.dataGridViewSubPanelButtonsTextBoxColumnLargeImage.Name = "dataGridViewSubPanelButtonsTextBoxColumnLargeImage";
        this.dataGridViewSubPanelButtonsTextBoxColumnLargeImage.Width = 300;
        // 
        // dataGridViewSubPanelButtonsTextBoxColumnHelpSource
        // 
        this.dataGridViewSubPanelButtonsTextBoxColumnHelpSource.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
        this.dataGridViewSubPanelButtonsTextBoxColumnHelpSource.DataPropertyName = "HelpSource";
        this.dataGridViewSubPanelButtonsTextBoxColumnHelpSource.HeaderText = "Help Source";
        this.dataGridViewSubPanelButtonsTextBoxColumnHelpSource.MinimumWidth = 100;
        this.dataGridViewSubPanelButtonsTextBoxColumnHelpSource.Name = "dataGridViewSubPanelButtonsTextBoxColumnHelpSource";
        // 
        // bindingSourceSubPanelButtonData
        // 
        this.bindingSourceSubPanelButtonData.DataSource = typeof(TalleRio.Data_Classes.ButtonData);
        // 
        // textBox1
        // 
        this.textBox1.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.bindingSourceRibbonPanelSourceData, "Title", true));
        this.textBox1.Location = new System.Drawing.Point(57, 12);
        this.textBox1.Name = "textBox1";
        this.textBox1.Size = new System.Drawing.Size(250, 20);
        this.textBox1.TabIndex = 0;
        // 
        // textBox2
        // 
        this.textBox2.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.bindingSourceRibbonPanelSourceData, "Description", true));
        this.textBox2.Location = new System.Drawing.Point(406, 13);
        this.textBox2.Name = "textBox2";
        this.textBox2.Size = new System.Drawing.Size(749, 20);
        this.textBox2.TabIndex = 1;
        // 
        // label4
        // 
        this.label4.AutoSize = true;
        this.label4.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.5F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
        this.label4.Location = new System.Drawing.Point(12, 13);
        this.label4.Name = "label4";
        this.label4.Size = new System.Drawing.Size(39, 16);
        this.label4.TabIndex = 18;
        this.label4.Text = "Title";
        // 
        // label5
        // 
        this.label5.AutoSize = true;
        this.label5.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.5F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
        this.label5.Location = new System.Drawing.Point(313, 13);
        this.label5.Name = "label5";
        this.label5.Size = new System.Drawing.Size(87, 16);
        this.label5.TabIndex = 19;
        this.label5.Text = "Description";
        // 
        // bindingSourceRibbonPanelSourceData
        // 
        this.bindingSourceRibbonPanelSourceData.DataSource = typeof(TalleRio.Data_Classes.RibbonPanelSourceData);
        // 
        // SubPanelForm
        // 
        this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
        this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
        this.ClientSize = new System.Drawing.Size(1167, 713);
        this.Controls.Add(this.label5);
        this.Controls.Add(this.label4);
        this.Controls.Add(this.textBox2);
        this.Controls.Add(this.textBox1);
        this.Controls.Add(this.btnEditSlideOutButton);
        this.Controls.Add(this.btnEditPanelButton);
        this.Controls.Add(this.btnEditRibbonButton);
        this.Controls.Add(this.btnAddSlideOutButton);
        this.Controls.Add(this.btnAddPanelButton);
        this.Controls.Add(this.btnAddRibbonButton);
        this.Controls.Add(this.btnOk);
        this.Controls.Add(this.label3);
        this.Controls.Add(this.dataGridViewSlideOutPanelButtons);
        this.Controls.Add(this.label2);
        this.Controls.Add(this.dataGridViewMainPanelButtons);
        this.Controls.Add(this.label1);
        this.Controls.Add(this.dataGridViewPanelButtons);
        this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
        this.Name = "SubPanelForm";
        this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
        this.Text = "Ribbon Panel";
        this.Load += new System.EventHandler(this.SubPanelForm_Load);
        ((System.ComponentModel.ISupportInitialize)(this.dataGridViewPanelButtons)).EndInit();
        ((System.ComponentModel.ISupportInitialize)(this.dataGridViewMainPanelButtons)).EndInit();
        ((System.ComponentModel.ISupportInitialize)(this.dataGridViewSlideOutPanelButtons)).EndInit();
        ((System.ComponentModel.ISupportInitialize)(this.bindingSourceSlideOutPanelButtonData)).EndInit();
        ((System.ComponentModel.ISupportInitialize)(this.bindingSourceMainPanelButtonData)).EndInit();
        ((System.ComponentModel.ISupportInitialize)(this.bindingSourceSubPanelButtonData)).EndInit();
        ((System.ComponentModel.ISupportInitialize)(this.bindingSourceRibbonPanelSourceData)).EndInit();
        this.ResumeLayout(false);
        this.PerformLayout();

    }
    /// <summary>
    /// These control fields are created in InitializeComponent and are declared non-nullable, which
    /// is why the constructor suppresses CS8618.
    /// </summary>
    private System.Windows.Forms.DataGridView dataGridViewPanelButtons;
    private System.Windows.Forms.DataGridView dataGridViewMainPanelButtons;
    private System.Windows.Forms.Label label2;
    private System.Windows.Forms.DataGridView dataGridViewSlideOutPanelButtons;
    private System.Windows.Forms.Label label3;
    private System.Windows.Forms.Button btnOk;
    private System.Windows.Forms.Button btnAddRibbonButton;
    private System.Windows.Forms.Button btnAddPanelButton;
    private System.Windows.Forms.Button btnAddSlideOutButton;
    private System.Windows.Forms.Button btnEditRibbonButton;
    private System.Windows.Forms.Button btnEditPanelButton;
    private System.Windows.Forms.Button btnEditSlideOutButton;
    private System.Windows.Forms.Label label1;
    private System.Windows.Forms.TextBox textBox1;
    private System.Windows.Forms.TextBox textBox2;
    private System.Windows.Forms.Label label4;
    private System.Windows.Forms.Label label5;
    #endregion
}
