/*
 * Runs a borderless WinForms tool window inside MicroStation that builds key map sheets. It
 * creates a numbered DGN file from a seed, writes a geographic coordinate system into it and
 * attaches a PDF map as a raster. It then places a border cell, a north arrow cell and a rectangle
 * that clips that raster. Most lookups go through ApplicationSettings with the county definition
 * path held in txtCoMap, so that box must hold a usable path before New, Attach Map or Clip Key
 * Map run. Control values are restored from user settings in the constructor and written back when
 * the close label is clicked.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.Net;

using Bentley.Interop;
using Bentley.Interop.MicroStationDGN;
using System.IO;

namespace ClipPDF
{
    /// <summary>
    /// Derives from the MicroStation WinForms adapter so the constructor can attach it as a
    /// top-level window of the host. Because the form has no border, dragging is handled by
    /// MainForm_MouseDown and closing by lblClose.
    /// </summary>
    public class MainForm : Bentley.MicroStation.WinForms.Adapter
    {
        // constants
        public const int WM_NCLBUTTONDOWN = 0xA1;
        /// <summary>
        /// Hit-test code for the title bar. Sent with WM_NCLBUTTONDOWN, it makes a press on the
        /// form body start a window move, as a caption drag would.
        /// </summary>
        public const int HT_CAPTION = 0x2;
        public const int mdStatus = 0;

        // dll Import statement for window messages
        [DllImport("user32.dll")]
        public static extern int SendMessage(IntPtr hWnd, int Msg, int wParam, int lParam);

        // dll Import statement for mouse movement
        [DllImportAttribute("user32.dll")]
        public static extern bool ReleaseCapture();

        // application objects
        private Bentley.Interop.MicroStationDGN.Application MSAPP;
        /// <summary>
        /// Set by CreateDGNFile to the design file it created.
        /// </summary>
        private Bentley.Interop.MicroStationDGN.DesignFile df;

        // controls
        private System.Windows.Forms.Button btnGO;
        private System.Windows.Forms.Label lblWidth;
        private System.Windows.Forms.Label lblHeight;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Button ntmMstn;
        private System.Windows.Forms.Label lblTitle;
        private System.Windows.Forms.Label lblClose;
        private System.Windows.Forms.ComboBox cboScale;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.ComboBox cboType;
        private System.Windows.Forms.Label lblType;
        private System.Windows.Forms.Label lblCoMap;
        private System.Windows.Forms.TextBox txtCoMap;
        private System.Windows.Forms.Button btnCoBrowse;
        private System.Windows.Forms.Button btnDGNNew;
        private System.Windows.Forms.Label lblDGN;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.HScrollBar scrSizeY;
        private System.Windows.Forms.HScrollBar scrSizeX;
        private System.Windows.Forms.Label lblYHigh;
        private System.Windows.Forms.Label lblXHigh;
        private System.Windows.Forms.Label lblYLow;
        private System.Windows.Forms.Label lblXLow;
        private System.Windows.Forms.Button btnClipMap;
        /// <summary>
        /// These boxes are public, unlike the other controls, so code outside the form that is
        /// handed this instance (such as the primitive command started in btnGO_Click) can reach
        /// them.
        /// </summary>
        public System.Windows.Forms.TextBox txtWidth;
        public System.Windows.Forms.TextBox txtHeight;
        public System.Windows.Forms.TextBox txtYHigh;
        public System.Windows.Forms.TextBox txtXHigh;
        public System.Windows.Forms.TextBox txtYLow;
        public System.Windows.Forms.TextBox txtXLow;
        public System.Windows.Forms.TextBox txtDGNFile;
        private System.Windows.Forms.Button btnAttach;
        private System.Windows.Forms.CheckBox chkUseWebPDF;
        private System.Windows.Forms.Label lblGCS;
        private System.Windows.Forms.Label label9;
        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.Panel pnlX;
        private System.Windows.Forms.CheckBox chkFedFund;
        private System.Windows.Forms.Button btnSettings;
        private System.Windows.Forms.GroupBox grpProxy;
        internal System.Windows.Forms.Label lblProxyPW;
        internal System.Windows.Forms.Label lblProxyUN;
        internal System.Windows.Forms.Label lblProxyExample;
        private System.Windows.Forms.TextBox txtProxyPW;
        private System.Windows.Forms.TextBox txtProxyUser;
        private System.Windows.Forms.TextBox txtProxyAddress;
        private System.Windows.Forms.CheckBox chkProxy;

        /// <summary>
        /// False while the constructor runs. It becomes true at the end even when the setup in the
        /// try block threw.
        /// </summary>
        private bool isInitialized;

        public MainForm()
        {
            isInitialized = false;
            InitializeComponent();
            // Attached to the host right after the controls exist and before any setting or
            // MicroStation value is loaded into them.
            this.AttachAsTopLevelForm(AddInMain.App, true);
            
            try
            {
                // Must run before the GCSName, PDFScale and other ApplicationSettings lookups
                // below and in the button handlers.
                ApplicationSettings.InitApplicationSettings();

                // init controls
                this.cboScale.SelectedIndex = 0;
                this.cboType.SelectedIndex = 0;
                this.pnlX.BackColor = System.Drawing.Color.White;
                this.lblClose.BackColor = System.Drawing.Color.White;
                this.lblClose.ForeColor = System.Drawing.Color.DimGray;

                LoadSettings();

                // make sure Microstation is loaded 
                MSAPP = new Bentley.Interop.MicroStationDGN.ApplicationClass();
                ApplicationFolders.oMSApp = MSAPP;
                this.txtDGNFile.Text = MSAPP.ActiveDesignFile.FullName;
                // Both values come from the county file, so the saved scale that LoadSettings
                // restored is replaced by the scale named in that file.
                this.lblGCS.Text = ApplicationSettings.GCSName(txtCoMap.Text);
                this.cboScale.Text = ApplicationSettings.PDFScale(txtCoMap.Text);

                // Binds each scroll bar's Text to the matching size box's Text.
                this.scrSizeX.DataBindings.Add("Text", this.txtWidth, "Text");
                this.scrSizeY.DataBindings.Add("Text", this.txtHeight, "Text");
                // Converts a size to a scroll position in thousandths, less 40: 0.160 becomes 160
                // - 40 = 120. A saved size below 0.040 gives a negative position, which the scroll
                // bar rejects with an exception that the catch below swallows.
                this.scrSizeY.Value = (int)(BELTALOR.Helpers.StringHelper.GetValidDouble(txtHeight.Text) * 1000 - 40);
                this.scrSizeX.Value = (int)(BELTALOR.Helpers.StringHelper.GetValidDouble(txtWidth.Text) * 1000 - 40);
            }
            catch (System.Exception ex)
            {
                System.Diagnostics.Debug.Print("EXCEPTION - MainForm Load: " + ex.Message);
            }

            isInitialized = true;
        }

        /// <summary>
        /// Copies saved user settings into the controls and the window position. The keys mirror
        /// SaveControls one for one, so any new persisted control needs an entry in both methods.
        /// </summary>
        private void LoadSettings()
        {
            this.txtCoMap.Text = Properties.Settings.Default.KeymapFile;
            this.Left = Properties.Settings.Default.frmLeft;
            this.Top = Properties.Settings.Default.frmTop;
            // A saved index outside the item lists (3 scales, 9 types) makes the setter throw,
            // which ends the constructor's setup early.
            this.cboScale.SelectedIndex = Properties.Settings.Default.kmScale;
            this.cboType.SelectedIndex = Properties.Settings.Default.kmType;
            this.chkFedFund.Checked = false;
            if (Properties.Settings.Default.kmFF) this.chkFedFund.Checked = true;
            this.txtWidth.Text = Properties.Settings.Default.kmWidth;
            this.txtHeight.Text = Properties.Settings.Default.kmHeight;
            this.txtXLow.Text = Properties.Settings.Default.kmLLX;
            this.txtYLow.Text = Properties.Settings.Default.kmLLY;
            this.txtXHigh.Text = Properties.Settings.Default.kmTRX;
            this.txtYHigh.Text = Properties.Settings.Default.kmTRY;
            this.chkUseWebPDF.Checked = false;
            if (Properties.Settings.Default.kmDownload) this.chkUseWebPDF.Checked = true;
            this.chkProxy.Checked = false;
            if (Properties.Settings.Default.kmUseProxy) this.chkProxy.Checked = true;
            this.txtProxyAddress.Text = Properties.Settings.Default.kmProxyAddress;
            this.txtProxyUser.Text = Properties.Settings.Default.kmProxyUser;
            this.txtProxyPW.Text = Properties.Settings.Default.kmProxyPW;
        }

        /// <summary>
        /// Writes the same keys LoadSettings reads and persists them with Save. In this form it is
        /// called only from lblClose_Click.
        /// </summary>
        private void SaveControls()
        {
            Properties.Settings.Default.frmLeft = this.Left;
            Properties.Settings.Default.frmTop = this.Top;
            Properties.Settings.Default.KeymapFile = this.txtCoMap.Text;
            Properties.Settings.Default.kmScale = this.cboScale.SelectedIndex;
            Properties.Settings.Default.kmType = this.cboType.SelectedIndex;
            Properties.Settings.Default.kmFF = this.chkFedFund.Checked;
            Properties.Settings.Default.kmWidth = this.txtWidth.Text;
            Properties.Settings.Default.kmHeight = this.txtHeight.Text;
            Properties.Settings.Default.kmLLX = this.txtXLow.Text;
            Properties.Settings.Default.kmLLY = this.txtYLow.Text;
            Properties.Settings.Default.kmTRX = this.txtXHigh.Text;
            Properties.Settings.Default.kmTRY = this.txtYHigh.Text;
            Properties.Settings.Default.kmDownload = this.chkUseWebPDF.Checked;
            Properties.Settings.Default.kmUseProxy = this.chkProxy.Checked;
            Properties.Settings.Default.kmProxyAddress = this.txtProxyAddress.Text;
            Properties.Settings.Default.kmProxyUser = this.txtProxyUser.Text;
            Properties.Settings.Default.kmProxyPW = this.txtProxyPW.Text;

            Properties.Settings.Default.Save();
        }

        /// <summary>
        /// Starts a MicroStation primitive command built around this form. What it captures and
        /// writes back is decided by CaptureClipCoordinates.
        /// </summary>
        private void btnGO_Click(object sender, EventArgs e)
        {
            MSAPP.CommandState.StartPrimitive(new CaptureClipCoordinates(this), false);
        }

        /// <summary>
        /// Returns true only when the seed exists and CreateDesignFile succeeds. A missing seed
        /// gives false with no message, while a creation error shows a message box and gives false.
        /// btnDGNNew_Click passes true for openFile and then writes to ActiveModelReference, so it
        /// relies on the new file being the open one.
        /// </summary>
        internal bool CreateDGNFile(string sSeedFile, string sNewFile, bool openFile)
        {
            bool createFile = false;

            try
            {
                // Does the seed file exist? 
                if (File.Exists(sSeedFile))
                {
                    df = MSAPP.CreateDesignFile(sSeedFile, sNewFile, openFile);
                    createFile = true;
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("Unable to create new DGN file: " + ex.Message);
                return false;
            }

            return createFile;
        }

        /// <summary>
        /// Lets the borderless form be dragged. Mouse capture is released and Windows is told the
        /// left button went down on the caption, so Windows runs its own move loop. Presses on
        /// child controls raise their own events and do not reach this handler.
        /// </summary>
        private void MainForm_MouseDown(object sender, MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Left)
            {
                ReleaseCapture();
                SendMessage(Handle, WM_NCLBUTTONDOWN, HT_CAPTION, 0);
            }

        }

        /// <summary>
        /// Lets the user pick a county definition XML file, starting in KeymapTextDir.
        /// </summary>
        private void btnCoBrowse_Click(object sender, EventArgs e)
        {
            try
            {
                System.Windows.Forms.OpenFileDialog fOpen = new System.Windows.Forms.OpenFileDialog();
                fOpen.Filter = "XML Files (.xml)|*.xml";
                fOpen.FilterIndex = 1;
                fOpen.Multiselect = false;
                fOpen.Title = "Open County Definition File";
                fOpen.InitialDirectory = ApplicationFolders.KeymapTextDir;

                System.Windows.Forms.DialogResult result = fOpen.ShowDialog();

                if (result == System.Windows.Forms.DialogResult.OK)
                {
                    // A new county file refreshes the GCS label and the scale. btnDGNNew_Click
                    // later reads the GCS key name back from lblGCS.
                    this.txtCoMap.Text = fOpen.FileName;
                    this.lblGCS.Text = ApplicationSettings.GCSName(txtCoMap.Text);
                    this.cboScale.Text = ApplicationSettings.PDFScale(txtCoMap.Text);
                }
            }
            catch (System.Exception ex)
            {
                System.Diagnostics.Debug.Print("EXCEPTION - Browse County: " + ex.Message);
            }
        }
        /// <summary>
        /// Turns the close area red with white text while the pointer rests on the panel.
        /// </summary>
        private void pnlX_MouseHover(object sender, EventArgs e)
        {
            pnlX.BackColor = System.Drawing.Color.Red;
            lblClose.BackColor = System.Drawing.Color.Red;
            lblClose.ForeColor = System.Drawing.Color.White;
        }

        /// <summary>
        /// Restores the white background and dim gray text that the constructor sets.
        /// </summary>
        private void pnlX_MouseLeave(object sender, EventArgs e)
        {
            pnlX.BackColor = System.Drawing.Color.White;
            lblClose.BackColor = System.Drawing.Color.White;
            lblClose.ForeColor = System.Drawing.Color.DimGray;
        }

        /// <summary>
        /// Settings are saved before Close.
        /// </summary>
        private void lblClose_Click(object sender, EventArgs e)
        {
            SaveControls();
            this.Close();
        }

        /// <summary>
        /// Suggests the next sheet name for the selected key map type from the files beside the
        /// active design file. For example, with P01.dgn and P03.dgn present for prefix P, the
        /// highest number is 3 and the result is P04.dgn; with none present it is P01.dgn.
        /// </summary>
        private string GetNextKeyMapFile()
        {
            string[] files = Directory.GetFiles(MSAPP.ActiveDesignFile.Path);

            // find existing
            int iLastInt = 0;
            foreach (string file in files)
            {
                
                // ext holds the whole file name with extension. It is lowercased before both
                // tests, so the prefix is matched against the lowercased name.
                string ext = System.IO.Path.GetFileName(file);
                if (ext.ToLower().Contains(".dgn") && ext.ToLower().Contains(ApplicationSettings.DGNNamePrefix(this.cboType.SelectedIndex)))  
                {
                    string[] parts = ext.Split('.');
                    if (parts.Length > 1)
                    {
                        // The last two characters before the first dot are read as the sheet
                        // number, so P03.dgn gives "03", which parses to 3.
                        if (BELTALOR.Helpers.StringHelper.GetValidInt32(parts[0].Substring(parts[0].Length - 2)) > iLastInt) iLastInt = BELTALOR.Helpers.StringHelper.GetValidInt32(parts[0].Substring(parts[0].Length - 2));
                    }
                }

            }

            // Numbers below 10 get a leading zero so names sort in order (P04). From 10 up the
            // number is used as is (P10).
            iLastInt = iLastInt + 1;
            if (iLastInt < 10)
                return ApplicationSettings.DGNNamePrefix(this.cboType.SelectedIndex) + "0" + iLastInt.ToString().Trim() + ".dgn";
            else
                return ApplicationSettings.DGNNamePrefix(this.cboType.SelectedIndex) + iLastInt.ToString().Trim() + ".dgn";

        }
        
        /// <summary>
        /// Builds a new key map file in this order: pick a name, create and open the file from the
        /// seed, write the GCS, optionally download the PDF, attach it, then fit view 1. Exceptions
        /// from any step are caught and printed to debug output only.
        /// </summary>
        private void btnDGNNew_Click(object sender, EventArgs e)
        {
            try
            {
                System.Windows.Forms.SaveFileDialog fSave = new System.Windows.Forms.SaveFileDialog();
                fSave.Filter = "DGN Files (.dgn)|*.dgn";
                fSave.Title = "Create Drawing File";
                fSave.InitialDirectory = MSAPP.ActiveDesignFile.Path;
                // The suggested name continues the numbering of existing sheets of this type in
                // the active file's folder.
                fSave.FileName = GetNextKeyMapFile();

                System.Windows.Forms.DialogResult result = fSave.ShowDialog();

                if (result == System.Windows.Forms.DialogResult.OK)
                {
                    this.txtDGNFile.Text = fSave.FileName;

                    // Opening the new file here makes the GCS write and the raster attach below
                    // act on it rather than on the previous file.
                    if (!CreateDGNFile(ApplicationFolders.KeymapSeed, this.txtDGNFile.Text, true))
                    {
                        System.Diagnostics.Debug.Print("Unable to create DGN " + this.txtDGNFile.Text);
                        return;
                    }

                    // create coordinate system
                    try
                    {
                        // The key name is the text of lblGCS, filled from the county file. If this
                        // fails, the failure is logged and the file is finished without a GCS.
                        GeographicCoordinateSystem GCS = MSAPP.CreateGCSFromKeyName(this.lblGCS.Text.Trim());
                        MSAPP.ActiveModelReference.WriteGCS(GCS, true, true);     
                    }
                    catch (System.Exception ex)
                    {
                        System.Diagnostics.Debug.Print("failed to create coordinate system: " + ex.Message);
                    }

                    // get updated file from web
                    if (this.chkUseWebPDF.Checked) DownloadFileFromWeb();

                    // finish new file
                    AttachRaster();
                    // The download runs before AttachRaster so the attach reads the fresh copy.
                    // Its result is not checked, so the attach uses whatever file is in
                    // KeymapTextDir.
                    MSAPP.CadInputQueue.SendCommand("fit all;selview 1", false);
                }

            }
            catch (System.Exception ex)
            {
                System.Diagnostics.Debug.Print("EXCEPTION -New DGN: " + ex.Message);
            }
        }

        /// <summary>
        /// Returns true only when the download completes. Errors are written to the console and
        /// give false. The URL is the county file's web location joined directly to its PDF file
        /// name, and the file is saved under that name in KeymapTextDir, where AttachRaster reads
        /// it.
        /// </summary>
        private bool DownloadFileFromWeb()
        {
            try
            {
                string sURL = ApplicationSettings.PDFWebLocation(txtCoMap.Text);
                string sFileName = ApplicationSettings.PDFFileName(txtCoMap.Text);

                if (this.chkProxy.Checked)
                {
                    // Passing true bypasses the proxy for local addresses. Setting
                    // GlobalProxySelection.Select also replaces the process-wide default proxy, so
                    // later web requests in this process use these credentials as well.
                    WebProxy proxy = new WebProxy(this.txtProxyAddress.Text, true);
                    proxy.Credentials = new System.Net.NetworkCredential(this.txtProxyUser.Text, this.txtProxyPW.Text);
                    System.Net.GlobalProxySelection.Select = proxy;
                    WebClient client = new WebClient() { Proxy = proxy };
                    // Both targets are plain string joins, so the web location must end with a
                    // slash and KeymapTextDir with a path separator.
                    client.DownloadFile(sURL + sFileName, ApplicationFolders.KeymapTextDir + sFileName);
                }
                else
                {
                    WebClient client = new WebClient();
                    client.DownloadFile(sURL + sFileName, ApplicationFolders.KeymapTextDir + sFileName);
                }

                return true;
            }

            catch (Exception ex)
            {
                Console.WriteLine("Exception:\n{0}\n{1}", ex.Message, ex.StackTrace);
            }
            return false;
        }
        
        /// <summary>
        /// Attaches the county PDF from KeymapTextDir read-only, combining the Fit and
        /// MaintainScale attach modes. Exceptions are not caught here: btnDGNNew_Click's outer
        /// catch logs them, and btnAttach_Click lets them propagate.
        /// </summary>
        private void AttachRaster()
        {
            RasterManager rasterManager = MSAPP.RasterManager;
            byte tLevel = 255;
            string filePath;

                    filePath = ApplicationFolders.KeymapTextDir + ApplicationSettings.PDFFileName(txtCoMap.Text);

                    rasterManager.Rasters.Attach(filePath, tLevel,
                        MsdAttachMode.msdAttachModeFit |
                        MsdAttachMode.msdAttachModeMaintainScale,
                        MsdFileAccessMode.msdFileAccessModeReadOnly, "", "");
        }

        /// <summary>
        /// Gives the label itself the same red hover look as the panel behind it.
        /// </summary>
        private void lblClose_MouseHover(object sender, EventArgs e)
        {
            pnlX.BackColor = System.Drawing.Color.Red;
            lblClose.BackColor = System.Drawing.Color.Red;
            lblClose.ForeColor = System.Drawing.Color.White;
        }

        /// <summary>
        /// Clears the raster at index 1 before attaching again. Any failure there, such as when no
        /// raster is attached yet, is ignored so the attach still runs.
        /// </summary>
        private void btnAttach_Click(object sender, EventArgs e)
        {
            try
            {
                MSAPP.RasterManager.Rasters[1].ExtendedInformation.IsSelected = true;
                MSAPP.RasterManager.Rasters.Detach();
            }
            catch 
            {
                // do nothing
            }
            
            AttachRaster();
            MSAPP.CadInputQueue.SendCommand("fit all;selview 1", false);
        }

        /// <summary>
        /// Places the border cell, then the north arrow cell, then the clip shape, reading corners
        /// and sizes from the text boxes and scales from the county file. Each cell is transformed,
        /// redrawn, added to the active model and then rewritten.
        /// </summary>
        private void btnClipMap_Click(object sender, EventArgs e)
        {
            double dScale = BELTALOR.Helpers.StringHelper.GetValidDouble(ApplicationSettings.BorderScale(txtCoMap.Text));
            Point3d Point1 = MSAPP.Point3dZero();
            Point1.X = BELTALOR.Helpers.StringHelper.GetValidDouble(txtXLow.Text);
            Point1.Y = BELTALOR.Helpers.StringHelper.GetValidDouble(txtYLow.Text);
            Point3d Cell1 = Point1;
            // The border origin is offset from the lower-left corner. For example, with the corner
            // at (100, 200), scale 10 and sizes 0.16 by 0.16, X = 100 - 77 + 0.08 = 23.08 and Y =
            // 200 - 44 + 0.112 = 156.112.
            Cell1.X = Point1.X - (dScale * 7.7) + (0.5 * BELTALOR.Helpers.StringHelper.GetValidDouble(txtWidth.Text));
            Cell1.Y = Point1.Y - (dScale * 4.4) + (0.7 * BELTALOR.Helpers.StringHelper.GetValidDouble(txtHeight.Text));

            // add border
            CellElement triBorder = MSAPP.CreateCellElement3(ApplicationSettings.FileTypeCell(this.cboType.SelectedIndex, this.chkFedFund.Checked), ref Cell1, false);
            // Scaling about the placement point keeps the cell's origin where it was computed.
            Matrix3d borderScale = MSAPP.Matrix3dFromScale(dScale);
            Transform3d borderTransform = MSAPP.Transform3dFromMatrix3dAndFixedPoint3d(ref borderScale, ref Cell1);
            triBorder.Transform(ref borderTransform);
            triBorder.Redraw(MsdDrawingMode.msdDrawingModeNormal);
            MSAPP.ActiveModelReference.AddElement(triBorder);
            triBorder.Rewrite();

            // add north arrow
            Point3d Point2 = MSAPP.Point3dZero();
            Point2.X = BELTALOR.Helpers.StringHelper.GetValidDouble(txtXHigh.Text);
            Point2.Y = BELTALOR.Helpers.StringHelper.GetValidDouble(txtYHigh.Text);
            Cell1 = Point2;
            // Still uses the border scale. For example, with the upper corner at (50, 80), scale
            // 10 and height 0.16, the arrow goes at (60, 79.968).
            Cell1.X = Point2.X + (dScale);
            Cell1.Y = Point2.Y - (0.2 * BELTALOR.Helpers.StringHelper.GetValidDouble(txtHeight.Text));
            CellElement pNorth = MSAPP.CreateCellElement3(ApplicationSettings.NorthArrowName(this.cboScale.SelectedIndex), ref Cell1, false);
            // dScale is switched to the arrow scale only after the arrow position has used the
            // border scale. Moving this line earlier would shift the arrow.
            dScale = BELTALOR.Helpers.StringHelper.GetValidDouble(ApplicationSettings.ArrowScale(txtCoMap.Text));
            Matrix3d pScale = MSAPP.Matrix3dFromScale(dScale);
            Transform3d pTransform = MSAPP.Transform3dFromMatrix3dAndFixedPoint3d(ref pScale, ref Cell1);
            pNorth.Transform(ref pTransform);
            pNorth.Redraw(MsdDrawingMode.msdDrawingModeNormal);
            MSAPP.ActiveModelReference.AddElement(pNorth);
            pNorth.Rewrite();

            // draw clip
            DrawClipShape(Point1);
        }
       
        /// <summary>
        /// Draws a closed five-point rectangle from the lower-left corner using the current width
        /// and height. For example, (1, 2) with size 0.16 by 0.1 gives (1,2), (1.16,2), (1.16,2.1),
        /// (1,2.1) and back to (1,2).
        /// </summary>
        private void DrawClipShape(Point3d Point)
        {
            // MicroStation: Clip Box
            Point3d[] Points = new Point3d[5];

            // lower left
            Points[0] = Point;

            // lower right
            Points[1] = Point; 
            Points[1].X = Point.X + BELTALOR.Helpers.StringHelper.GetValidDouble(txtWidth.Text);
 
            // upper right
            Points[2] = Points[1];
            Points[2].Y = Point.Y + BELTALOR.Helpers.StringHelper.GetValidDouble(txtHeight.Text);

            // upper left
            Points[3] = Points[2];
            Points[3].X = Points[2].X - BELTALOR.Helpers.StringHelper.GetValidDouble(txtWidth.Text);

            // lower left closed
            Points[4] = Point;

            // Unfilled, colour 0, line weight 4, created with no template element.
            ShapeElement myShape = MSAPP.CreateShapeElement1(null, ref Points, MsdFillMode.msdFillModeNotFilled);
            myShape.Color = 0;
            myShape.LineWeight = 4;
            myShape.Redraw(MsdDrawingMode.msdDrawingModeNormal);
            MSAPP.ActiveModelReference.AddElement(myShape);
            // Once stored, the shape becomes the clip boundary, in world coordinates, of the
            // raster at index 1. A map must therefore already be attached.
            myShape.Rewrite();

            // add clip
            MSAPP.RasterManager.Rasters[1].SetClipBoundary(myShape, MsdReferenceSystem.msdReferenceSystemWorld);
            MSAPP.CadInputQueue.SendCommand("fit all;selview 1", false);        
        
        }

        /// <summary>
        /// Validates on leaving the box. Non-numeric text becomes 0.04 without moving the scroll
        /// bar, and values outside 0.04 to 0.3 show a message. An accepted value moves the scroll
        /// bar, whose ValueChanged rewrites the text with three decimals: 0.2 becomes position 160
        /// and then "0.200".
        /// </summary>
        private void txtWidth_Leave(object sender, EventArgs e)
        {
            string sPrior = txtWidth.Text;
            if (!BELTALOR.Helpers.StringHelper.IsNumeric(txtWidth.Text))
            {
                txtWidth.Text = "0.04";
            }
            else if (BELTALOR.Helpers.StringHelper.GetValidDouble(txtWidth.Text) < 0.04 || BELTALOR.Helpers.StringHelper.GetValidDouble(txtWidth.Text) > 0.3)
            {
                MessageBox.Show("Value range for width is 0.040 - 0.300 ");
                txtWidth.Text = sPrior;
            }
            else
                this.scrSizeX.Value = (int)(BELTALOR.Helpers.StringHelper.GetValidDouble(txtWidth.Text) * 1000 - 40);
        }

        /// <summary>
        /// Same rules as txtWidth_Leave, applied to the height and scrSizeY.
        /// </summary>
        private void txtHeight_Leave(object sender, EventArgs e)
        {
            string sPrior = txtHeight.Text;
            if (!BELTALOR.Helpers.StringHelper.IsNumeric(txtHeight.Text))
            {
                txtHeight.Text = "0.04";
            }
            else if (BELTALOR.Helpers.StringHelper.GetValidDouble(txtHeight.Text) < 0.04 || BELTALOR.Helpers.StringHelper.GetValidDouble(txtHeight.Text) > 0.3)
            {
                MessageBox.Show("Value range for height is 0.040 - 0.300 ");
                txtHeight.Text = sPrior;
            }
            else
                this.scrSizeY.Value = (int)(BELTALOR.Helpers.StringHelper.GetValidDouble(txtHeight.Text) * 1000 - 40);
        }
           
        private void scrSizeX_Leave(object sender, EventArgs e)
        {

        }

        private void scrSizeY_Leave(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// Non-numeric corner text falls back to 0.0. Any number is accepted, with no range check;
        /// the other three corner boxes behave the same way.
        /// </summary>
        private void txtXLow_Leave(object sender, EventArgs e)
        {
            if (!BELTALOR.Helpers.StringHelper.IsNumeric(txtXLow.Text))
            {
                txtXLow.Text = "0.0";
            }
        }

        private void txtYLow_Leave(object sender, EventArgs e)
        {
            if (!BELTALOR.Helpers.StringHelper.IsNumeric(txtYLow.Text))
            {
                txtYLow.Text = "0.0";
            }
        }

        private void txtXHigh_Leave(object sender, EventArgs e)
        {
            if (!BELTALOR.Helpers.StringHelper.IsNumeric(txtXHigh.Text))
            {
                txtXHigh.Text = "0.0";
            }
        }

        private void txtYHigh_Leave(object sender, EventArgs e)
        {
            if (!BELTALOR.Helpers.StringHelper.IsNumeric(txtYHigh.Text))
            {
                txtYHigh.Text = "0.0";
            }
        }

        /// <summary>
        /// Inverse of the text-to-position conversion. Position 0 gives 0.040, and the highest
        /// position a user can reach (Maximum 269 minus the default LargeChange of 10, plus 1,
        /// which is 260) gives 0.300.
        /// </summary>
        private void scrSizeX_ValueChanged(object sender, EventArgs e)
        {   
            this.txtWidth.Text = ((double)((this.scrSizeX.Value + 40) / (double)1000)).ToString("F3");
        }

        private void scrSizeY_ValueChanged(object sender, EventArgs e)
        {
            this.txtHeight.Text = ((double)((this.scrSizeY.Value + 40) / (double)1000)).ToString("F3");
        }

        /// <summary>
        /// Toggles the form between heights of 335 and 485. panel1 is anchored on all sides and
        /// grows with the form, and grpProxy sits at 29 + 316 = 345 in form coordinates, so it
        /// shows only at the taller height.
        /// </summary>
        private void btnSettings_Click(object sender, EventArgs e)
        {
            if (btnSettings.Text.Contains("Hide"))
            {
                btnSettings.Text = "Settings";
                this.Size = new System.Drawing.Size(this.Size.Width, 335);
            }
            else
            {
                btnSettings.Text = "Hide Settings";
                this.Size = new System.Drawing.Size(this.Size.Width, 485);
            }
        }


        #region Windows Form Designer generated code
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.btnGO = new System.Windows.Forms.Button();
            this.txtWidth = new System.Windows.Forms.TextBox();
            this.lblWidth = new System.Windows.Forms.Label();
            this.lblHeight = new System.Windows.Forms.Label();
            this.txtHeight = new System.Windows.Forms.TextBox();
            this.panel1 = new System.Windows.Forms.Panel();
            this.btnSettings = new System.Windows.Forms.Button();
            this.grpProxy = new System.Windows.Forms.GroupBox();
            this.lblProxyPW = new System.Windows.Forms.Label();
            this.lblProxyUN = new System.Windows.Forms.Label();
            this.lblProxyExample = new System.Windows.Forms.Label();
            this.txtProxyPW = new System.Windows.Forms.TextBox();
            this.txtProxyUser = new System.Windows.Forms.TextBox();
            this.txtProxyAddress = new System.Windows.Forms.TextBox();
            this.chkProxy = new System.Windows.Forms.CheckBox();
            this.label9 = new System.Windows.Forms.Label();
            this.lblGCS = new System.Windows.Forms.Label();
            this.btnAttach = new System.Windows.Forms.Button();
            this.chkUseWebPDF = new System.Windows.Forms.CheckBox();
            this.chkFedFund = new System.Windows.Forms.CheckBox();
            this.lblCoMap = new System.Windows.Forms.Label();
            this.txtCoMap = new System.Windows.Forms.TextBox();
            this.btnCoBrowse = new System.Windows.Forms.Button();
            this.btnDGNNew = new System.Windows.Forms.Button();
            this.lblDGN = new System.Windows.Forms.Label();
            this.txtDGNFile = new System.Windows.Forms.TextBox();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.scrSizeY = new System.Windows.Forms.HScrollBar();
            this.scrSizeX = new System.Windows.Forms.HScrollBar();
            this.lblYHigh = new System.Windows.Forms.Label();
            this.txtYHigh = new System.Windows.Forms.TextBox();
            this.lblXHigh = new System.Windows.Forms.Label();
            this.txtXHigh = new System.Windows.Forms.TextBox();
            this.lblYLow = new System.Windows.Forms.Label();
            this.txtYLow = new System.Windows.Forms.TextBox();
            this.lblXLow = new System.Windows.Forms.Label();
            this.txtXLow = new System.Windows.Forms.TextBox();
            this.btnClipMap = new System.Windows.Forms.Button();
            this.cboType = new System.Windows.Forms.ComboBox();
            this.lblType = new System.Windows.Forms.Label();
            this.cboScale = new System.Windows.Forms.ComboBox();
            this.label2 = new System.Windows.Forms.Label();
            this.ntmMstn = new System.Windows.Forms.Button();
            this.lblTitle = new System.Windows.Forms.Label();
            this.lblClose = new System.Windows.Forms.Label();
            this.pnlX = new System.Windows.Forms.Panel();
            this.panel1.SuspendLayout();
            this.grpProxy.SuspendLayout();
            this.groupBox1.SuspendLayout();
            this.pnlX.SuspendLayout();
            this.SuspendLayout();
            // 
            // btnGO
            // 
            this.btnGO.Location = new System.Drawing.Point(206, 278);
            this.btnGO.Name = "btnGO";
            this.btnGO.Size = new System.Drawing.Size(98, 23);
            this.btnGO.TabIndex = 20;
            this.btnGO.Text = "Design Clip Area";
            this.btnGO.UseVisualStyleBackColor = true;
            this.btnGO.Click += new System.EventHandler(this.btnGO_Click);
            // 
            // txtWidth
            // 
            this.txtWidth.Location = new System.Drawing.Point(83, 14);
            this.txtWidth.Name = "txtWidth";
            this.txtWidth.Size = new System.Drawing.Size(100, 20);
            this.txtWidth.TabIndex = 8;
            this.txtWidth.Text = "0.160";
            this.txtWidth.Leave += new System.EventHandler(this.txtWidth_Leave);
            // 
            // lblWidth
            // 
            this.lblWidth.AutoSize = true;
            this.lblWidth.Location = new System.Drawing.Point(39, 17);
            this.lblWidth.Name = "lblWidth";
            this.lblWidth.Size = new System.Drawing.Size(40, 13);
            this.lblWidth.TabIndex = 2;
            this.lblWidth.Text = "Size X:";
            // 
            // lblHeight
            // 
            this.lblHeight.AutoSize = true;
            this.lblHeight.Location = new System.Drawing.Point(218, 17);
            this.lblHeight.Name = "lblHeight";
            this.lblHeight.Size = new System.Drawing.Size(40, 13);
            this.lblHeight.TabIndex = 4;
            this.lblHeight.Text = "Size Y:";
            // 
            // txtHeight
            // 
            this.txtHeight.Location = new System.Drawing.Point(265, 14);
            this.txtHeight.Name = "txtHeight";
            this.txtHeight.Size = new System.Drawing.Size(100, 20);
            this.txtHeight.TabIndex = 9;
            this.txtHeight.Text = "0.160";
            this.txtHeight.Leave += new System.EventHandler(this.txtHeight_Leave);
            // 
            // panel1
            // 
            this.panel1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.panel1.BackColor = System.Drawing.SystemColors.Control;
            this.panel1.Controls.Add(this.btnSettings);
            this.panel1.Controls.Add(this.grpProxy);
            this.panel1.Controls.Add(this.label9);
            this.panel1.Controls.Add(this.lblGCS);
            this.panel1.Controls.Add(this.btnAttach);
            this.panel1.Controls.Add(this.chkUseWebPDF);
            this.panel1.Controls.Add(this.chkFedFund);
            this.panel1.Controls.Add(this.lblCoMap);
            this.panel1.Controls.Add(this.txtCoMap);
            this.panel1.Controls.Add(this.btnCoBrowse);
            this.panel1.Controls.Add(this.btnDGNNew);
            this.panel1.Controls.Add(this.lblDGN);
            this.panel1.Controls.Add(this.txtDGNFile);
            this.panel1.Controls.Add(this.groupBox1);
            this.panel1.Controls.Add(this.btnClipMap);
            this.panel1.Controls.Add(this.cboType);
            this.panel1.Controls.Add(this.lblType);
            this.panel1.Controls.Add(this.cboScale);
            this.panel1.Controls.Add(this.label2);
            this.panel1.Controls.Add(this.btnGO);
            this.panel1.Location = new System.Drawing.Point(0, 29);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(421, 310);
            this.panel1.TabIndex = 5;
            // 
            // btnSettings
            // 
            this.btnSettings.Location = new System.Drawing.Point(14, 278);
            this.btnSettings.Name = "btnSettings";
            this.btnSettings.Size = new System.Drawing.Size(82, 23);
            this.btnSettings.TabIndex = 29;
            this.btnSettings.Text = "Settings";
            this.btnSettings.UseVisualStyleBackColor = true;
            this.btnSettings.Click += new System.EventHandler(this.btnSettings_Click);
            // 
            // grpProxy
            // 
            this.grpProxy.Controls.Add(this.lblProxyPW);
            this.grpProxy.Controls.Add(this.lblProxyUN);
            this.grpProxy.Controls.Add(this.lblProxyExample);
            this.grpProxy.Controls.Add(this.txtProxyPW);
            this.grpProxy.Controls.Add(this.txtProxyUser);
            this.grpProxy.Controls.Add(this.txtProxyAddress);
            this.grpProxy.Controls.Add(this.chkProxy);
            this.grpProxy.Location = new System.Drawing.Point(8, 316);
            this.grpProxy.Name = "grpProxy";
            this.grpProxy.Size = new System.Drawing.Size(406, 131);
            this.grpProxy.TabIndex = 28;
            this.grpProxy.TabStop = false;
            this.grpProxy.Text = "Proxy Server";
            // 
            // lblProxyPW
            // 
            this.lblProxyPW.AutoSize = true;
            this.lblProxyPW.Enabled = false;
            this.lblProxyPW.Location = new System.Drawing.Point(43, 102);
            this.lblProxyPW.Name = "lblProxyPW";
            this.lblProxyPW.Size = new System.Drawing.Size(56, 13);
            this.lblProxyPW.TabIndex = 41;
            this.lblProxyPW.Text = "Password:";
            // 
            // lblProxyUN
            // 
            this.lblProxyUN.AutoSize = true;
            this.lblProxyUN.Enabled = false;
            this.lblProxyUN.Location = new System.Drawing.Point(36, 76);
            this.lblProxyUN.Name = "lblProxyUN";
            this.lblProxyUN.Size = new System.Drawing.Size(63, 13);
            this.lblProxyUN.TabIndex = 40;
            this.lblProxyUN.Text = "User Name:";
            // 
            // lblProxyExample
            // 
            this.lblProxyExample.AutoSize = true;
            this.lblProxyExample.Enabled = false;
            this.lblProxyExample.Location = new System.Drawing.Point(106, 51);
            this.lblProxyExample.Name = "lblProxyExample";
            this.lblProxyExample.Size = new System.Drawing.Size(201, 13);
            this.lblProxyExample.TabIndex = 39;
            this.lblProxyExample.Text = "(Example: http://proxy.example.com:port)";
            // 
            // txtProxyPW
            // 
            this.txtProxyPW.Location = new System.Drawing.Point(105, 99);
            this.txtProxyPW.Name = "txtProxyPW";
            this.txtProxyPW.Size = new System.Drawing.Size(135, 20);
            this.txtProxyPW.TabIndex = 21;
            this.txtProxyPW.Text = "#";
            this.txtProxyPW.UseSystemPasswordChar = true;
            // 
            // txtProxyUser
            // 
            this.txtProxyUser.Location = new System.Drawing.Point(105, 73);
            this.txtProxyUser.Name = "txtProxyUser";
            this.txtProxyUser.Size = new System.Drawing.Size(135, 20);
            this.txtProxyUser.TabIndex = 20;
            this.txtProxyUser.Text = "#";
            // 
            // txtProxyAddress
            // 
            this.txtProxyAddress.Location = new System.Drawing.Point(105, 28);
            this.txtProxyAddress.Name = "txtProxyAddress";
            this.txtProxyAddress.Size = new System.Drawing.Size(274, 20);
            this.txtProxyAddress.TabIndex = 19;
            this.txtProxyAddress.Text = "#";
            // 
            // chkProxy
            // 
            this.chkProxy.AutoSize = true;
            this.chkProxy.Location = new System.Drawing.Point(21, 30);
            this.chkProxy.Name = "chkProxy";
            this.chkProxy.Size = new System.Drawing.Size(74, 17);
            this.chkProxy.TabIndex = 18;
            this.chkProxy.Text = "Use Proxy";
            this.chkProxy.UseVisualStyleBackColor = true;
            // 
            // label9
            // 
            this.label9.AutoSize = true;
            this.label9.Location = new System.Drawing.Point(43, 49);
            this.label9.Name = "label9";
            this.label9.Size = new System.Drawing.Size(32, 13);
            this.label9.TabIndex = 27;
            this.label9.Text = "GCS:";
            // 
            // lblGCS
            // 
            this.lblGCS.AutoSize = true;
            this.lblGCS.Location = new System.Drawing.Point(81, 49);
            this.lblGCS.Name = "lblGCS";
            this.lblGCS.Size = new System.Drawing.Size(32, 13);
            this.lblGCS.TabIndex = 26;
            this.lblGCS.Text = "GCS:";
            // 
            // btnAttach
            // 
            this.btnAttach.Location = new System.Drawing.Point(102, 278);
            this.btnAttach.Name = "btnAttach";
            this.btnAttach.Size = new System.Drawing.Size(98, 23);
            this.btnAttach.TabIndex = 18;
            this.btnAttach.Text = "Attach Map";
            this.btnAttach.UseVisualStyleBackColor = true;
            this.btnAttach.Click += new System.EventHandler(this.btnAttach_Click);
            // 
            // chkUseWebPDF
            // 
            this.chkUseWebPDF.AutoSize = true;
            this.chkUseWebPDF.Location = new System.Drawing.Point(272, 255);
            this.chkUseWebPDF.Name = "chkUseWebPDF";
            this.chkUseWebPDF.Size = new System.Drawing.Size(142, 17);
            this.chkUseWebPDF.TabIndex = 17;
            this.chkUseWebPDF.Text = "Download Updated PDF";
            this.chkUseWebPDF.UseVisualStyleBackColor = true;
            // 
            // chkFedFund
            // 
            this.chkFedFund.AutoSize = true;
            this.chkFedFund.Location = new System.Drawing.Point(284, 48);
            this.chkFedFund.Name = "chkFedFund";
            this.chkFedFund.Size = new System.Drawing.Size(124, 17);
            this.chkFedFund.TabIndex = 2;
            this.chkFedFund.Text = "Use Federal Funding";
            this.chkFedFund.UseVisualStyleBackColor = true;
            // 
            // lblCoMap
            // 
            this.lblCoMap.AutoSize = true;
            this.lblCoMap.Location = new System.Drawing.Point(8, 103);
            this.lblCoMap.Name = "lblCoMap";
            this.lblCoMap.Size = new System.Drawing.Size(62, 13);
            this.lblCoMap.TabIndex = 18;
            this.lblCoMap.Text = "Map Name:";
            // 
            // txtCoMap
            // 
            this.txtCoMap.Location = new System.Drawing.Point(73, 100);
            this.txtCoMap.Name = "txtCoMap";
            this.txtCoMap.Size = new System.Drawing.Size(274, 20);
            this.txtCoMap.TabIndex = 5;
            this.txtCoMap.Text = "#";
            // 
            // btnCoBrowse
            // 
            this.btnCoBrowse.Location = new System.Drawing.Point(351, 98);
            this.btnCoBrowse.Name = "btnCoBrowse";
            this.btnCoBrowse.Size = new System.Drawing.Size(61, 23);
            this.btnCoBrowse.TabIndex = 6;
            this.btnCoBrowse.Text = "Browse...";
            this.btnCoBrowse.UseVisualStyleBackColor = true;
            this.btnCoBrowse.Click += new System.EventHandler(this.btnCoBrowse_Click);
            // 
            // btnDGNNew
            // 
            this.btnDGNNew.Location = new System.Drawing.Point(351, 71);
            this.btnDGNNew.Name = "btnDGNNew";
            this.btnDGNNew.Size = new System.Drawing.Size(47, 23);
            this.btnDGNNew.TabIndex = 4;
            this.btnDGNNew.Text = "New...";
            this.btnDGNNew.UseVisualStyleBackColor = true;
            this.btnDGNNew.Click += new System.EventHandler(this.btnDGNNew_Click);
            // 
            // lblDGN
            // 
            this.lblDGN.AutoSize = true;
            this.lblDGN.Location = new System.Drawing.Point(5, 76);
            this.lblDGN.Name = "lblDGN";
            this.lblDGN.Size = new System.Drawing.Size(65, 13);
            this.lblDGN.TabIndex = 14;
            this.lblDGN.Text = "DGN Name:";
            // 
            // txtDGNFile
            // 
            this.txtDGNFile.Location = new System.Drawing.Point(72, 73);
            this.txtDGNFile.Name = "txtDGNFile";
            this.txtDGNFile.Size = new System.Drawing.Size(275, 20);
            this.txtDGNFile.TabIndex = 3;
            this.txtDGNFile.Text = "#";
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.scrSizeY);
            this.groupBox1.Controls.Add(this.scrSizeX);
            this.groupBox1.Controls.Add(this.lblYHigh);
            this.groupBox1.Controls.Add(this.txtYHigh);
            this.groupBox1.Controls.Add(this.lblXHigh);
            this.groupBox1.Controls.Add(this.txtXHigh);
            this.groupBox1.Controls.Add(this.lblYLow);
            this.groupBox1.Controls.Add(this.txtYLow);
            this.groupBox1.Controls.Add(this.txtHeight);
            this.groupBox1.Controls.Add(this.lblXLow);
            this.groupBox1.Controls.Add(this.txtWidth);
            this.groupBox1.Controls.Add(this.txtXLow);
            this.groupBox1.Controls.Add(this.lblHeight);
            this.groupBox1.Controls.Add(this.lblWidth);
            this.groupBox1.Location = new System.Drawing.Point(8, 129);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(406, 121);
            this.groupBox1.TabIndex = 7;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Clip Area";
            // 
            // scrSizeY
            // 
            this.scrSizeY.Location = new System.Drawing.Point(264, 37);
            this.scrSizeY.Maximum = 269;
            this.scrSizeY.Name = "scrSizeY";
            this.scrSizeY.Size = new System.Drawing.Size(135, 17);
            this.scrSizeY.TabIndex = 12;
            this.scrSizeY.ValueChanged += new System.EventHandler(this.scrSizeY_ValueChanged);
            this.scrSizeY.Leave += new System.EventHandler(this.scrSizeY_Leave);
            // 
            // scrSizeX
            // 
            this.scrSizeX.Location = new System.Drawing.Point(83, 37);
            this.scrSizeX.Maximum = 269;
            this.scrSizeX.Name = "scrSizeX";
            this.scrSizeX.Size = new System.Drawing.Size(135, 17);
            this.scrSizeX.TabIndex = 10;
            this.scrSizeX.ValueChanged += new System.EventHandler(this.scrSizeX_ValueChanged);
            this.scrSizeX.Leave += new System.EventHandler(this.scrSizeX_Leave);
            // 
            // lblYHigh
            // 
            this.lblYHigh.AutoSize = true;
            this.lblYHigh.Location = new System.Drawing.Point(245, 97);
            this.lblYHigh.Name = "lblYHigh";
            this.lblYHigh.Size = new System.Drawing.Size(17, 13);
            this.lblYHigh.TabIndex = 17;
            this.lblYHigh.Text = "Y:";
            // 
            // txtYHigh
            // 
            this.txtYHigh.Location = new System.Drawing.Point(269, 94);
            this.txtYHigh.Name = "txtYHigh";
            this.txtYHigh.Size = new System.Drawing.Size(123, 20);
            this.txtYHigh.TabIndex = 16;
            this.txtYHigh.Text = "0.1";
            this.txtYHigh.Leave += new System.EventHandler(this.txtYHigh_Leave);
            // 
            // lblXHigh
            // 
            this.lblXHigh.AutoSize = true;
            this.lblXHigh.Location = new System.Drawing.Point(7, 97);
            this.lblXHigh.Name = "lblXHigh";
            this.lblXHigh.Size = new System.Drawing.Size(70, 13);
            this.lblXHigh.TabIndex = 15;
            this.lblXHigh.Text = "Upper Left X:";
            // 
            // txtXHigh
            // 
            this.txtXHigh.Location = new System.Drawing.Point(83, 94);
            this.txtXHigh.Name = "txtXHigh";
            this.txtXHigh.Size = new System.Drawing.Size(123, 20);
            this.txtXHigh.TabIndex = 15;
            this.txtXHigh.Text = "0.1";
            this.txtXHigh.Leave += new System.EventHandler(this.txtXHigh_Leave);
            // 
            // lblYLow
            // 
            this.lblYLow.AutoSize = true;
            this.lblYLow.Location = new System.Drawing.Point(245, 71);
            this.lblYLow.Name = "lblYLow";
            this.lblYLow.Size = new System.Drawing.Size(17, 13);
            this.lblYLow.TabIndex = 13;
            this.lblYLow.Text = "Y:";
            // 
            // txtYLow
            // 
            this.txtYLow.Location = new System.Drawing.Point(269, 68);
            this.txtYLow.Name = "txtYLow";
            this.txtYLow.Size = new System.Drawing.Size(123, 20);
            this.txtYLow.TabIndex = 14;
            this.txtYLow.Text = "0.1";
            this.txtYLow.Leave += new System.EventHandler(this.txtYLow_Leave);
            // 
            // lblXLow
            // 
            this.lblXLow.AutoSize = true;
            this.lblXLow.Location = new System.Drawing.Point(7, 71);
            this.lblXLow.Name = "lblXLow";
            this.lblXLow.Size = new System.Drawing.Size(70, 13);
            this.lblXLow.TabIndex = 11;
            this.lblXLow.Text = "Lower Left X:";
            // 
            // txtXLow
            // 
            this.txtXLow.Location = new System.Drawing.Point(83, 68);
            this.txtXLow.Name = "txtXLow";
            this.txtXLow.Size = new System.Drawing.Size(123, 20);
            this.txtXLow.TabIndex = 13;
            this.txtXLow.Text = "0.1";
            this.txtXLow.Leave += new System.EventHandler(this.txtXLow_Leave);
            // 
            // btnClipMap
            // 
            this.btnClipMap.Location = new System.Drawing.Point(309, 278);
            this.btnClipMap.Name = "btnClipMap";
            this.btnClipMap.Size = new System.Drawing.Size(98, 23);
            this.btnClipMap.TabIndex = 21;
            this.btnClipMap.Text = "Clip Key Map";
            this.btnClipMap.UseVisualStyleBackColor = true;
            this.btnClipMap.Click += new System.EventHandler(this.btnClipMap_Click);
            // 
            // cboType
            // 
            this.cboType.FormattingEnabled = true;
            this.cboType.Items.AddRange(new object[] {
            "Roadway",
            "R/W Crtl Survey",
            "R/W Map Detail",
            "R/W Maintenance",
            "R/W Fed Aid",
            "Landscape",
            "Lighting",
            "Signal",
            "Sign/Mark"});
            this.cboType.Location = new System.Drawing.Point(283, 18);
            this.cboType.Name = "cboType";
            this.cboType.Size = new System.Drawing.Size(125, 21);
            this.cboType.TabIndex = 1;
            // 
            // lblType
            // 
            this.lblType.AutoSize = true;
            this.lblType.Location = new System.Drawing.Point(199, 21);
            this.lblType.Name = "lblType";
            this.lblType.Size = new System.Drawing.Size(79, 13);
            this.lblType.TabIndex = 7;
            this.lblType.Text = "Key Map Type:";
            // 
            // cboScale
            // 
            this.cboScale.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.cboScale.FormattingEnabled = true;
            this.cboScale.Items.AddRange(new object[] {
            "1\"=2miles",
            "1\"=4miles",
            "1\"=8miles"});
            this.cboScale.Location = new System.Drawing.Point(81, 18);
            this.cboScale.Name = "cboScale";
            this.cboScale.Size = new System.Drawing.Size(104, 21);
            this.cboScale.TabIndex = 0;
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(38, 21);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(37, 13);
            this.label2.TabIndex = 5;
            this.label2.Text = "Scale:";
            // 
            // ntmMstn
            // 
            this.ntmMstn.BackColor = System.Drawing.Color.Transparent;
            this.ntmMstn.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.ntmMstn.ForeColor = System.Drawing.Color.Transparent;
            this.ntmMstn.Image = global::ClipPDF.Properties.Resources.mstn;
            this.ntmMstn.Location = new System.Drawing.Point(0, 2);
            this.ntmMstn.Name = "ntmMstn";
            this.ntmMstn.Size = new System.Drawing.Size(25, 21);
            this.ntmMstn.TabIndex = 6;
            this.ntmMstn.UseVisualStyleBackColor = false;
            // 
            // lblTitle
            // 
            this.lblTitle.AutoSize = true;
            this.lblTitle.Location = new System.Drawing.Point(31, 8);
            this.lblTitle.Name = "lblTitle";
            this.lblTitle.Size = new System.Drawing.Size(148, 13);
            this.lblTitle.TabIndex = 7;
            this.lblTitle.Text = "Key Map Sheet Clip PDF 2.02";
            // 
            // lblClose
            // 
            this.lblClose.AutoSize = true;
            this.lblClose.BackColor = System.Drawing.Color.Transparent;
            this.lblClose.Font = new System.Drawing.Font("Microsoft NeoGothic", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblClose.ForeColor = System.Drawing.Color.DimGray;
            this.lblClose.Location = new System.Drawing.Point(14, 5);
            this.lblClose.Name = "lblClose";
            this.lblClose.Size = new System.Drawing.Size(20, 21);
            this.lblClose.TabIndex = 22;
            this.lblClose.Text = "X";
            this.lblClose.Click += new System.EventHandler(this.lblClose_Click);
            this.lblClose.MouseHover += new System.EventHandler(this.lblClose_MouseHover);
            // 
            // pnlX
            // 
            this.pnlX.BackColor = System.Drawing.Color.Transparent;
            this.pnlX.Controls.Add(this.lblClose);
            this.pnlX.Location = new System.Drawing.Point(374, 0);
            this.pnlX.Name = "pnlX";
            this.pnlX.Size = new System.Drawing.Size(47, 30);
            this.pnlX.TabIndex = 23;
            this.pnlX.MouseLeave += new System.EventHandler(this.pnlX_MouseLeave);
            this.pnlX.MouseHover += new System.EventHandler(this.pnlX_MouseHover);
            // 
            // MainForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.White;
            this.ClientSize = new System.Drawing.Size(421, 339);
            this.Controls.Add(this.pnlX);
            this.Controls.Add(this.lblTitle);
            this.Controls.Add(this.ntmMstn);
            this.Controls.Add(this.panel1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "MainForm";
            this.Text = "Key Map Sheet Clip PDF 2.0.1";
            this.MouseDown += new System.Windows.Forms.MouseEventHandler(this.MainForm_MouseDown);
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            this.grpProxy.ResumeLayout(false);
            this.grpProxy.PerformLayout();
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.pnlX.ResumeLayout(false);
            this.pnlX.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        #endregion
    }
     
}
