/*
 * Drives a MicroStation add-in form through fixed stages: pick a PDF, attach it as a raster,
 * define a clip area, then clip the raster, outline it and place a key map cell.
 * StagedControlToggler enables the Browse, Attach, Define and Clip buttons in that order, so the
 * current stage number is how many of them are usable. Handlers share pdfRaster, clipSquare and
 * the toggler's stage, and most of them move the stage forward or back. The last map file, form
 * position, type and funding flag are restored from user settings on load and saved on close.
 */
using System;
using System.IO;
using System.Linq;
using System.Collections.Generic;
using System.Windows.Forms;
using M = Bentley.Interop.MicroStationDGN;
using Bentley.MicroStation.WinForms;
using BELTALOR.Helpers;

namespace KeyMapPdf
{
  public partial class MainForm : Adapter
  {
    public M.Application MSAPP;
    private M.DesignFile df;
    public ClipSquare clipSquare;
    /// <summary>
    /// The raster the clip works on; it is null before an attach, after a failed attach and after a
    /// clip.
    /// </summary>
    public M.Raster pdfRaster;
    public StagedControlToggler stageToggler;
    /// <summary>
    /// Makes the reset in MainForm_Activated run only on the first activation.
    /// </summary>
    private bool formActivated;

    /// <summary>
    /// Each value equals the number of toggler buttons it enables, e.g. Design = 3 enables Browse,
    /// Attach and Define Clip Area.
    /// </summary>
    public static class Stages
    {
      public const int None = 0;
      public const int Browse = 1;
      public const int Attach = 2;
      public const int Design = 3;
      public const int Clip = 4;
    }
    public MainForm()
    {
      this.InitializeComponent();
      this.Text = "Key Map Sheet Clip PDF " + BELTALOR.Helpers.VersionHelper.GetMajorMinor();

      AttachAsTopLevelForm((Bentley.ResourceManagement.IMatchLifetime)AddInMain.MyAddIn, true);
      try
      {
        // Must be created before LoadSettings, because setting txtCoMap.Text there fires
        // txtCoMap_TextChanged, which uses the toggler.
        stageToggler = new StagedControlToggler(btnCoBrowse, btnAttach, btnGO, btnClipMap);
        this.clipSquare = new ClipSquare();
        foreach (var km_type in KeyMapConfig.KeyMapTypes)
        {
          cboType.Items.Add(km_type);
        }
        LoadSettings();

        // Starts at Attach only when the remembered PDF still exists; otherwise only Browse is
        // enabled.
        if (txtCoMap.Text != "" && File.Exists(txtCoMap.Text))
          stageToggler.SetStage(Stages.Attach);
        else
          stageToggler.SetStage(Stages.Browse);

        // Created last, so an exception earlier in this block leaves MSAPP null.
        MSAPP = new M.ApplicationClass();
        ApplicationFolders.oMSApp = MSAPP;
      }
      catch (Exception ex)
      {
        MessageBox.Show(ex.Message);
        DMCommon.MessageCenterMsg(string.Format("EXCEPTION - MainForm Load: {0}", ex.Message), M.MsdMessageCenterPriority.msdMessageCenterPriorityError);
      }
    }

    private void LoadSettings()
    {
      txtCoMap.Text = Properties.Settings.Default.KeymapFile;
      this.Left = Properties.Settings.Default.frmLeft;
      this.Top = Properties.Settings.Default.frmTop;
      // The saved index must fit the types just added; an out-of-range value throws and lands in
      // the constructor's catch.
      cboType.SelectedIndex = Properties.Settings.Default.kmType;
      chkFedFund.Checked = false;
      if (Properties.Settings.Default.kmFF)
        chkFedFund.Checked = true;
    }

    private void SaveControlSettings()
    {
      Properties.Settings.Default.frmLeft = this.Left;
      Properties.Settings.Default.frmTop = this.Top;
      Properties.Settings.Default.KeymapFile = txtCoMap.Text;
      Properties.Settings.Default.kmType = cboType.SelectedIndex;
      Properties.Settings.Default.kmFF = chkFedFund.Checked;
      Properties.Settings.Default.Save();
    }

    /// <summary>
    /// On a missing raster, drops back to Attach so the user has to attach the PDF again.
    /// </summary>
    public bool PdfValidate()
    {
      if (!HasRaster(pdfRaster))
      {
        stageToggler.SetStage(Stages.Attach);
        MessageBox.Show("There was an issue reading the attached PDF, was it deleted or modified?");
        return false;
      }
      return true;
    }

    /// <summary>
    /// The same button clears the clip area at the Clip stage; otherwise it starts the
    /// coordinate-capture primitive, passing this form.
    /// </summary>
    private void btnGO_Click(object sender, EventArgs e)
    {
      if (stageToggler.CurrentStage == Stages.Clip)
      {
        ClearBtnToDesignBtn();
        stageToggler.SetStage(Stages.Design);
      }
      else
      {
        if (!PdfValidate())
          return;
        MSAPP.CommandState.StartPrimitive(new CaptureClipCoordinates(this), false);
      }
    }

    internal void DesignBtnToClearBtn()
    {
      btnGO.Text = "Clear Clip Area";
      scaleBox.Enabled = false;
    }

    internal void ClearBtnToDesignBtn()
    {
      btnGO.Text = "Define Clip Area";
      clipSquare.ResetTransient();
      scaleBox.Enabled = true;
    }

    /// <summary>
    /// Returns false without creating anything when the seed file is missing or creation throws; on
    /// success df holds the new file.
    /// </summary>
    internal bool CreateDGNFile(string sSeedFile, string sNewFile, bool openFile)
    {
      try
      {
        if (File.Exists(sSeedFile))
        {
          df = MSAPP.CreateDesignFile(sSeedFile, sNewFile, openFile);
          return true;
        }
      }
      catch (Exception ex)
      {
        DMCommon.MessageCenterMsg(string.Format("Unable to create new DGN file: {0}", ex.Message), M.MsdMessageCenterPriority.msdMessageCenterPriorityError);
      }
      return false;
    }

    private void btnCoBrowse_Click(object sender, EventArgs e)
    {
      try
      {
        var dlgBrowse = new OpenFileDialog();
        dlgBrowse.Filter = "PDF Files (.pdf)|*.pdf";
        dlgBrowse.FilterIndex = 1;
        dlgBrowse.Multiselect = false;
        dlgBrowse.Title = "Open PDF Map";
        dlgBrowse.InitialDirectory = MSAPP.ActiveDesignFile.Path;
        if (dlgBrowse.ShowDialog() == DialogResult.OK)
        {
          txtCoMap.Text = dlgBrowse.FileName;
          stageToggler.SetStage(Stages.Attach);
        }
      }
      catch (Exception ex)
      {
        DMCommon.MessageCenterMsg(string.Format("EXCEPTION - Browse County: {0}", ex.Message), M.MsdMessageCenterPriority.msdMessageCenterPriorityError);
      }
    }

    /// <summary>
    /// Example: type code "EA" with KEYSEA03.dgn and KEYSEA07.dgn present gives 7 + 1 =
    /// "KEYSEA08.dgn"; with no matches it gives "KEYSEA01.dgn". Numbers of 10 or more are not
    /// padded.
    /// </summary>
    private string GetNextKeyMapFile()
    {
      var code = (cboType.SelectedItem as KeyMapType).Code; // ex: EA
      var name = "KEYS" + code; // ex: KEYSEA

      string[] sDgnFiles = Directory.GetFiles(MSAPP.ActiveDesignFile.Path, name + "*.dgn");
      int iCurrentNumber = 0;

      foreach (var sFile in sDgnFiles)
      {
        // remove "KEYSXX" leaving the 2 sequence digits ex: KEYSEA03.dgn => "03"
        var number = StringHelper.GetValidInt32(Path.GetFileNameWithoutExtension(sFile).Substring(name.Length));
        if (number > iCurrentNumber) // find highest
          iCurrentNumber = number;
      }
      iCurrentNumber++; // get next number

      // padd with 0 ? "05" : "16"
      return name + (iCurrentNumber < 10 ? "0" + iCurrentNumber.ToString().Trim() : iCurrentNumber.ToString().Trim()) + ".dgn";
    }

    /// <summary>
    /// Creates and opens a new DGN from the seed, then attaches the PDF into it. Any exception is
    /// swallowed, and a failed create stops before the attach.
    /// </summary>
    private void btnDGNNew_Click(object sender, EventArgs e)
    {
      try
      {
        var dlgSave = new SaveFileDialog();
        dlgSave.Filter = "DGN Files (.dgn)|*.dgn";
        dlgSave.Title = "Create Drawing File";
        dlgSave.InitialDirectory = MSAPP.ActiveDesignFile.Path;
        dlgSave.FileName = GetNextKeyMapFile();
        if (dlgSave.ShowDialog() == DialogResult.OK)
        {
          txtDGNFile.Text = dlgSave.FileName;
          if (!CreateDGNFile(ApplicationFolders.KeymapSeed, txtDGNFile.Text, true))
            return;
          AttachRaster();
          MSAPP.CadInputQueue.SendCommand("fit all;selview 1;choose none;filedesign");
        }
      }
      catch (Exception) { }
    }

    /// <summary>
    /// Any exception from the raster manager counts as no raster.
    /// </summary>
    public bool HasRaster(M.Raster raster)
    {
      try
      {
        return MSAPP.RasterManager.Rasters.GetElementFromRaster(raster) != null;
      }
      catch (Exception)
      {
        return false;
      }
    }

    private void btnAttach_Click(object sender, EventArgs e)
    {
      // Re-attaching from Design or Clip rewinds to Attach and drops any clip square already
      // drawn.
      if (stageToggler.CurrentStage > Stages.Attach)
      {
        stageToggler.SetStage(Stages.Attach);
        clipSquare.ResetTransient();
      }

      try
      {
        if (this.pdfRaster != null)
        {
          // Selects the previous raster before the Detach call. Failures are ignored, so a stale
          // raster does not block the new attach.
          this.pdfRaster.ExtendedInformation.IsSelected = true;
          MSAPP.RasterManager.Rasters.Detach();
        }
      }
      catch { }


      AttachRaster();
      MSAPP.CadInputQueue.SendCommand("fit all;selview 1;choose none;filedesign");
    }

    /// <summary>
    /// Attaches the picked PDF read-only as a raster fitted to the view and keeps it as the raster the clip works on;
    /// the form moves on to the Design stage. A failed attach leaves no raster and the form at Attach.
    /// </summary>
    private void AttachRaster()
    {
      try
      {
        pdfRaster = MSAPP.RasterManager.Rasters.Attach(txtCoMap.Text, (byte)255,
            M.MsdAttachMode.msdAttachModeFit | M.MsdAttachMode.msdAttachModeMaintainScale,
            M.MsdFileAccessMode.msdFileAccessModeReadOnly, "", "");
        stageToggler.SetStage(Stages.Design);
      }
      catch (Exception ex)
      {
        pdfRaster = null;
        DMCommon.MessageCenterMsg(string.Format("Unable to attach the PDF: {0}", ex.Message), M.MsdMessageCenterPriority.msdMessageCenterPriorityError);
      }
    }

    /// <summary>Clips the attached PDF to the clip square.</summary>
    private void DrawClipShape()
    {
      clipSquare.Clip(pdfRaster, MSAPP);
    }

    /// <summary>
    /// Clips the raster, copies its clip boundary into an unfilled shape on level "MapOutline_dp",
    /// then places the funding-specific cell offset from the clip point.
    /// </summary>
    private void btnClipMap_Click(object sender, EventArgs e)
    {
      clipSquare.ResetTransient();
      if (!PdfValidate())
        return;

      try
      {
        DrawClipShape();

        var coordinates = pdfRaster.ClipBoundary.GetVertices();
        var clipShape = MSAPP.CreateShapeElement1(null, ref coordinates, M.MsdFillMode.msdFillModeNotFilled);
        clipShape.Level = MSAPP.ActiveModelReference.Levels.Find("MapOutline_dp");
        MSAPP.ActiveModelReference.AddElement(clipShape);

        // get the cell we need to place for this PDF
        var tmpCell = chkFedFund.Checked ? (cboType.SelectedItem as KeyMapType).FederalCell : (cboType.SelectedItem as KeyMapType).StandardCell;
        // A cell named "none", in any case, ends the handler with a message; this return skips the
        // reset at the end, so pdfRaster and the stage stay as they were.
        if (tmpCell.ToLower() == "none")
        {
          MessageBox.Show("The " + (chkFedFund.Checked ? "federal" : "standard") + " cell for \"" + (cboType.SelectedItem as KeyMapType).Display + "\" is undefined. The PDF will not be clipped.");
          return;
        }

        // Origin is the clip point minus the configured offset, e.g. point (1000, 500) and offset
        // (10, 20) give (990, 480).
        var asOrigin = MapConfig.Section.MapOffset.ToPoint3d();
        asOrigin.X = clipSquare.GetPoint().X - asOrigin.X;
        asOrigin.Y = clipSquare.GetPoint().Y - asOrigin.Y;

        if (tmpCell.Contains(":")) // e.g. Zone_01:MN-1825S
        {
          // Only the parts before and after the first colon are used; the library is attached as
          // "<part>.cel".
          string[] sCell = tmpCell.Split(':');
          tmpCell = sCell[1];
          try
          {
            MSAPP.AttachCellLibrary(sCell[0] + ".cel");
          }
          catch (Exception)
          {
            MessageBox.Show("Unable to attach cell library '" + sCell[0] + "', the map will not be clipped.");
            stageToggler.SetStage(Stages.Design);
            ClearBtnToDesignBtn();
            return;
          }
        }

        M.CellElement asCurrentCell;
        try
        {
          asCurrentCell = MSAPP.CreateCellElement3(tmpCell, ref asOrigin);
        }
        catch (Exception)
        {
          MessageBox.Show("Unable to create cell element '" + tmpCell + "', the map will not be clipped.");
          stageToggler.SetStage(Stages.Design);
          ClearBtnToDesignBtn();
          return;
        }

        asCurrentCell.Redraw();
        MSAPP.ActiveModelReference.AddElement(asCurrentCell);
        asCurrentCell.Rewrite();

        MSAPP.CadInputQueue.SendCommand("fit all;selview 1;choose none;filedesign");
      }
      catch (Exception) { }

      // Runs after a finished clip and after any swallowed exception, so the next clip needs a
      // fresh attach.
      pdfRaster = null;
      stageToggler.SetStage(Stages.Attach);
    }

    private void MainForm_FormClosed(object sender, FormClosedEventArgs e)
    {
      clipSquare.ResetTransient();
      SaveControlSettings();
    }

    /// <summary>
    /// Keeps the numeric box, scroll bar and preset radios in step. Setting a value fires these
    /// controls' change handlers again, but the second pass sets the same value, so the handlers
    /// stop there. A value matching no preset unchecks all three radios.
    /// </summary>
    private void updateScale(int value)
    {
      scaleNumeric.Value = Convert.ToDecimal(value);
      scaleScrollBar.Value = value;

      // The scroll bar's Maximum is 109 with the default LargeChange of 10, so dragging reaches at
      // most 100, which matches the numeric box's default range of 1–100.
      smallScaleRB.Checked = KeyMapConfig.KeyMapScales.Small.Value == value;
      mediumScaleRB.Checked = KeyMapConfig.KeyMapScales.Medium.Value == value;
      largeScaleRB.Checked = KeyMapConfig.KeyMapScales.Large.Value == value;
    }

    private void smallScaleRB_CheckedChanged(object sender, EventArgs e)
    {
      if (smallScaleRB.Checked)
        updateScale(KeyMapConfig.KeyMapScales.Small.Value);
    }

    private void mediumScaleRB_CheckedChanged(object sender, EventArgs e)
    {
      if (mediumScaleRB.Checked)
        updateScale(KeyMapConfig.KeyMapScales.Medium.Value);
    }

    private void largeScaleRB_CheckedChanged(object sender, EventArgs e)
    {
      if (largeScaleRB.Checked)
        updateScale(KeyMapConfig.KeyMapScales.Large.Value);
    }

    private void scaleScrollBar_Scroll(object sender, ScrollEventArgs e)
    {
      updateScale(scaleScrollBar.Value);
    }

    private void scaleNumeric_ValueChanged(object sender, EventArgs e)
    {
      updateScale(Convert.ToInt32(scaleNumeric.Value));
    }

    /// <summary>
    /// Returns the percent as shown, e.g. 50 for "50%", not 0.5.
    /// </summary>
    public double GetScalePercentage()
    {
      return (double)scaleNumeric.Value;
    }

    /// <summary>
    /// Editing the path while at Design or Clip sends the form back to Attach; a missing file
    /// leaves only Browse enabled.
    /// </summary>
    private void txtCoMap_TextChanged(object sender, EventArgs e)
    {
      if (!File.Exists(txtCoMap.Text))
        stageToggler.SetStage(Stages.Browse);
      else if (stageToggler.CurrentStage != Stages.Attach)
        stageToggler.SetStage(Stages.Attach);
    }

    private void btnGO_EnabledChanged(object sender, EventArgs e)
    {
      // StagedControlToggler's constructor disables btnGO before stageToggler is assigned, which
      // fires this handler while the field is still null.
      if (stageToggler == null) return;
      // When the Define button is disabled or has just been enabled, it goes back to its "Define
      // Clip Area" state and the scale box is unlocked.
      if (stageToggler.CurrentStage <= Stages.Design)
      {
        clipSquare.ResetTransient();
        btnGO.Text = "Define Clip Area";
        scaleBox.Enabled = true;
      }
    }

    private void MainForm_Activated(object sender, EventArgs e)
    {
      if (formActivated) return;
      formActivated = true;
      // Fixes the labels not correctly aligning right on load
      this.txtDGNFile.Text = "";
      // Clearing the path fires txtCoMap_TextChanged and sets the Browse stage, so on first
      // display the PDF restored from settings is discarded.
      this.txtCoMap.Text = "";
      
      // Fixes selection offset issue
      this.cboType.SelectedIndex = 0; 
      this.chkFedFund.Checked = false;

      // Fixes scrollbar and label offset
      updateScale(KeyMapConfig.KeyMapScales.Small.Value);
    }
  }

  /// <summary>
  /// Displays the value with a percent sign, e.g. 25 shows as "25%".
  /// </summary>
  internal class PercentageUpDown : NumericUpDown
  {
    protected override void UpdateEditText()
    {
      this.Text = Value + "%";
    }
  }

  /// <summary>
  /// Every control starts disabled, and the stage starts at 0, the same as Stages.None.
  /// </summary>
  public class StagedControlToggler
  {
    List<Control> controls;
    public int CurrentStage
    {
      get { return currentStage; }
    }
    int currentStage;

    public StagedControlToggler(params Control[] controls)
    {
      this.controls = new List<Control>(controls);
      foreach (var ctrl in this.controls)
        ctrl.Enabled = false;
    }

    /// <summary>
    /// Enables the first index controls and disables the rest, e.g. 2 enables Browse and Attach and
    /// disables Define and Clip. Valid indexes run from 0 to the control count.
    /// </summary>
    public void SetStage(int index)
    {
      currentStage = index;
      for (int i = 0; i < index; i++)
        controls[i].Enabled = true;
      for (int i = index; i < controls.Count; i++)
        controls[i].Enabled = false;
    }
  }
}
