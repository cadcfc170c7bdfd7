/*
 * Shows the names of the models in the open design file in a drop-down, filtered by three
 * model-type check boxes, and makes the chosen name the active model. The first, previous, next
 * and last buttons only change the combo box's SelectedIndex, so
 * comboBoxModelNames_SelectedIndexChanged is the one place that refreshes the button states and
 * activates a model. Platform events from the add-in Program rebuild the list when a design file
 * is opened, when the active model changes, or when a model is undeleted. The constructor
 * registers these handlers and then fills the list for the current model.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

namespace ModelNavigator
{
  public partial class FormNavigator : Bentley.MstnPlatformNET.WinForms.Adapter
  {
    #region Constructor
    //-----------------------------------------------------------------------------*

    public FormNavigator (Program addinProgram)
    {
      InitializeComponent();

      // The title carries the assembly version, so the designer's plain title is replaced once
      // InitializeComponent has run.
      this.Text = "Model Navigator (v" + Assembly.GetExecutingAssembly().GetName().Version.ToString() + ")";

      // KeyPreview lets the form see key events before the focused control does.
      this.KeyPreview = true;
      this.KeyPress += new System.Windows.Forms.KeyPressEventHandler (onKeyPress);

      // The Program reference must be set and its events hooked before the list is filled.
      addEventHandlers (addinProgram);
      populateModelNameComboBox();

    } // FormNavigator

    #endregion

    #region Event Handlers
    //-----------------------------------------------------------------------------*

    private void addEventHandlers (Program addinProgram)
    {
      program = addinProgram;
      program.NewDesignFileEvent += new Bentley.MstnPlatformNET.AddIn.NewDesignFileEventHandler (this.onDesignFileChanged);
      program.ModelChangedEvent += new Bentley.MstnPlatformNET.AddIn.ModelChangedEventHandler (this.onModelChanged);
      this.KeyUp += new KeyEventHandler (this.keyUp);

    } // addEventHandlers

    //-----------------------------------------------------------------------------*

    private void onKeyPress (object sender, System.Windows.Forms.KeyPressEventArgs keyPressEventArgs)
    {
    } // onKeyPress

    //-----------------------------------------------------------------------------*

    private void keyUp (object sender, KeyEventArgs keyEventArgs)
    {
    }

    //.............................................................................

    private void populateModelNameComboBox (string activeModelName)
    {
      // The three check box states pick which model types are listed, so the list must be rebuilt
      // whenever one of them changes.
      List<string> modelNames = KeyinCommands.GetModelNames (checkBoxDesign.Checked, checkBoxDrawing.Checked, checkBoxSheet.Checked);

      comboBoxModelNames.Items.Clear();
      // Clearing the items alone does not clear the shown text, so ResetText blanks it before the
      // new names go in.
      comboBoxModelNames.ResetText();

      foreach (var name in modelNames)
      {
        comboBoxModelNames.Items.Add (name);
      }

      // The list may not hold the active model when its type is filtered out. In that case the
      // first entry is selected, or nothing if the list is empty.
      if (modelNames.Contains (activeModelName))
      {
        comboBoxModelNames.SelectedIndex = comboBoxModelNames.FindStringExact (activeModelName);
      }
      else if (comboBoxModelNames.Items.Count > 0)
      {
        comboBoxModelNames.SelectedIndex = 0;
      }

      // Called again here because the selection may not change when the list is rebuilt.
      DisableFirstLastModelButtons();

    } // populateModelNameComboBox

    //.............................................................................

    private void populateModelNameComboBox()
    {
      string activeModelName = KeyinCommands.GetCurrentModelName();
      this.populateModelNameComboBox (activeModelName);

    } // populateModelNameComboBox

    //-----------------------------------------------------------------------------*

    private void DisableFirstLastModelButtons()
    {
      // With one item the index is both 0 and Count - 1, so all four buttons are disabled. With an
      // empty list the index is -1 and Count - 1 is -1, so only last and next are disabled.
      if (comboBoxModelNames.SelectedIndex == 0)
      {
        buttonFirstModel.Enabled = false;
        buttonPrevious.Enabled = false;
      }
      else
      {
        buttonFirstModel.Enabled = true;
        buttonPrevious.Enabled = true;
      }
      if (comboBoxModelNames.SelectedIndex == comboBoxModelNames.Items.Count - 1)
      {
        buttonLastModel.Enabled = false;
        buttonNext.Enabled = false;
      }
      else
      {
        buttonLastModel.Enabled = true;
        buttonNext.Enabled = true;
      }

    } // DisableFirstLastModelButtons

    #endregion

    #region UI Controls
    //-----------------------------------------------------------------------------*

    private void checkBoxDesign_CheckedChanged (object sender, EventArgs e)
    {
      // Only unchecking is guarded. If no type would stay checked, the box is set back to checked,
      // which raises this handler again before the repopulate below.
      if (!checkBoxDesign.Checked)
      {
        if (!this.AllowStateChange())
        {
          this.checkBoxDesign.Checked = true;
        }
      }
      this.populateModelNameComboBox();
    } // checkBoxDesign_CheckedChanged

    //-----------------------------------------------------------------------------*

    private void checkBoxDrawing_CheckedChanged (object sender, EventArgs e)
    {
      if (!checkBoxDrawing.Checked)
      {
        if (!this.AllowStateChange())
        {
            this.checkBoxDrawing.Checked = true;
        }
      }
      this.populateModelNameComboBox();
    } // checkBoxDrawing_CheckedChanged

    //-----------------------------------------------------------------------------*

    private void checkBoxSheet_CheckedChanged (object sender, EventArgs e)
    {
      if (!checkBoxSheet.Checked)
      {
        if (!this.AllowStateChange())
        {
          this.checkBoxSheet.Checked = true;
        }
      }
      this.populateModelNameComboBox();
    } // checkBoxSheet_CheckedChanged

    //-----------------------------------------------------------------------------*

    private bool AllowStateChange()
    {
      // True while at least one type is still checked. The check box has already changed when this
      // runs, so it tests the new state.
      if (this.checkBoxDesign.Checked ||
        this.checkBoxDrawing.Checked ||
        this.checkBoxSheet.Checked)
        return true;
      else
      {
        MessageBox.Show ("At least one model type must be selected");
        return false;
      }
    }

    //.............................................................................

    private void comboBoxModelNames_SelectedIndexChanged (object sender, EventArgs e)
    {
      this.DisableFirstLastModelButtons();

      this.Cursor = Cursors.WaitCursor;
      // SelectedItem is read with no null test, so this expects a selection to exist.
      System.String modelName = comboBoxModelNames.SelectedItem.ToString();
      string activeModelName = KeyinCommands.GetActiveModelName();

      // Skips ActivateModel when the chosen model is already active, so no redundant activation
      // takes place.
      if (modelName != activeModelName)
        KeyinCommands.ActivateModel (modelName);

      this.Cursor = Cursors.Default;
      // Focus goes back to the form so that its key handling still works after a mouse pick.
      this.Focus();

    } // comboBoxModelNames_SelectedIndexChanged

    //-----------------------------------------------------------------------------*

    private void buttonPrevious_Click (object sender, EventArgs e)
    {
      // Both step buttons set SelectedIndex and leave activation to the SelectedIndexChanged
      // handler.
      if (comboBoxModelNames.SelectedIndex > 0)
      { 
        comboBoxModelNames.SelectedIndex = comboBoxModelNames.SelectedIndex - 1;
      }

    } // buttonPrevious_Click

    //-----------------------------------------------------------------------------*

    private void buttonNext_Click (object sender, EventArgs e)
    {
      // At the last index this test fails. It also fails on an empty list, where -1 equals Count -
      // 1.
      if (comboBoxModelNames.SelectedIndex != comboBoxModelNames.Items.Count - 1)
      {
        comboBoxModelNames.SelectedIndex = comboBoxModelNames.SelectedIndex + 1;
      }

    } // buttonNext_Click

    //-----------------------------------------------------------------------------*

    private void buttonFirstModel_Click (object sender, EventArgs e)
    {
      if (comboBoxModelNames.Items.Count > 0)
        comboBoxModelNames.SelectedIndex = 0;

    } // buttonFirstModel_Click

    //-----------------------------------------------------------------------------*

    private void buttonLastModel_Click (object sender, EventArgs e)
    {
      comboBoxModelNames.SelectedIndex = comboBoxModelNames.Items.Count - 1;

    } // buttonLastModel_Click

    #endregion

    #region Event Handlers
    //-----------------------------------------------------------------------------*

    private void onDesignFileChanged (object sender, Bentley.MstnPlatformNET.AddIn.NewDesignFileEventArgs args)
    { 
      // The event fires at more than one stage, and the list is only rebuilt once the new file is
      // open.
      if (args.WhenCode == Bentley.MstnPlatformNET.AddIn.NewDesignFileEventArgs.When.AfterDesignFileOpen)
        this.populateModelNameComboBox();
    }

    //-----------------------------------------------------------------------------*

    private void onModelChanged (object sender, Bentley.MstnPlatformNET.AddIn.ModelChangedEventArgs args)
    {
      // The name and type are read before the branches, because both cases below use them.
      Bentley.DgnPlatformNET.ModelInfo modelInfo = args.DgnModelRef.GetModelInfo();
      string modelName = modelInfo.Name;
      var modelType = args.DgnModelRef.ModelType;

      if (args.Change == Bentley.MstnPlatformNET.AddIn.ModelChangedEventArgs.ChangeType.UnDelete)
      {
        // If an undeleted model's type is filtered out, its box is checked. That raises the
        // CheckedChanged handler, which repopulates so the model appears.
        if (modelType == Bentley.DgnPlatformNET.DgnModelType.Normal && !this.checkBoxDesign.Checked)
        {
          this.checkBoxDesign.Checked = true;
        }
        else if (modelType == Bentley.DgnPlatformNET.DgnModelType.Sheet && !this.checkBoxSheet.Checked)
        {
          this.checkBoxSheet.Checked = true;
        }
        else if (modelType == Bentley.DgnPlatformNET.DgnModelType.Drawing && !this.checkBoxDrawing.Checked)
        {
          this.checkBoxDrawing.Checked = true;
        }
      }

      // An Active change rebuilds the list with the new model's name, so that name ends up
      // selected.
      if (args.Change == Bentley.MstnPlatformNET.AddIn.ModelChangedEventArgs.ChangeType.Active)
      {
        // SuspendLayout and ResumeLayout hold off layout while the list is cleared and refilled.
        this.comboBoxModelNames.SuspendLayout();
        this.populateModelNameComboBox (modelName);
        this.comboBoxModelNames.ResumeLayout();
      }

    } // onModelChanged

    //-----------------------------------------------------------------------------*

    #endregion

  } // end FormNavigator

} // end namespace ModelNavigator
