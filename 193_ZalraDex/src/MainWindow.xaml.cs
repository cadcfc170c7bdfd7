/*
 * Builds a window that lists named points and alignments from the active design model and its
 * attachments, and writes inverse, station/offset and CSV reports about the points the user
 * selects. MainWindow keeps one open instance in s_window and binds its two grids to
 * Globals.pointsList and Globals.alignmentsList. Methods fills those shared lists, and its readers
 * append only, so SOLRIMEXGetPoints and SOLRIMEXGetAlignments clear them first. The report path
 * calls CheckifPW before GetWorkSet, because GetWorkSet reads the Globals.isPW flag that CheckifPW
 * sets. SendGA posts a usage event before the help and about actions; it returns false on opt-out,
 * on a non-OK status or on any exception.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Windows;
using Bentley.MstnPlatformNET;
using Bentley.MstnPlatformNET.WPF;
using Bentley.DgnPlatformNET;
using Bentley.SurveyNET.SDK;
using Bentley.GeometryNET;
using Bentley.RalmeNo.SDK;
using Bentley.RalmeNo.GeometryModel.SDK;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Formatting;
using ZalraDex;
using Microsoft.Win32;
using System.IO;
using BCOM = System.Runtime.InteropServices.ComTypes;

namespace ZalraDex
    {
    /// <summary>
    /// Interaction logic for MainWindow.xaml
    /// </summary>
    ///
    public partial class MainWindow : Window
        {
        /// <summary>
        /// Holds the single open window; OpenWindow creates a window only while this is null, and
        /// OnClosed sets it back to null.
        /// </summary>
        public static MainWindow s_window = null;
        /// <summary>
        /// Links this WPF window to the host application; it is attached in the constructor and
        /// detached and disposed in OnClosed.
        /// </summary>
        private WPFInteropHelper m_wndHelper;
        public String NULL { get; private set; }


        /// <summary>
        /// Builds the XAML content, then attaches the window to ZalraDexApp.Instance under the key
        /// "ZalraDexWindow" so the host can manage it.
        /// </summary>
        public MainWindow()
            {
            InitializeComponent();
            m_wndHelper = new WPFInteropHelper(this);
            m_wndHelper.Attach(ZalraDexApp.Instance, true, "ZalraDexWindow");
            }

        /// <summary>
        /// The string argument is not read; a second call while the window is open does nothing.
        /// </summary>
        public static void OpenWindow(string unparsed)
            {
            if (s_window == null)
                {
                s_window = new MainWindow();
                // Loads the lists before they are bound, so the grids show the current model's
                // points and alignments as soon as the window appears.
                Methods.SOLRIMEXGetPoints();
                // The grid binds to the shared list object itself, so later reloads that clear and
                // refill Globals.pointsList use the same bound list.
                s_window.dataGrid_PointList.ItemsSource = Globals.pointsList;
                Methods.SOLRIMEXGetAlignments();
                s_window.dataGrid_Alignments.ItemsSource = Globals.alignmentsList;
                s_window.Show();
                }
            }

        public static void CloseWindow(string unparsed)
            {
            if (s_window != null)
                {
                s_window.Close();
                }
            }

        /// <summary>
        /// Runs base.OnClosed before detaching and disposing the helper, then clears s_window so
        /// the next OpenWindow builds a new window.
        /// </summary>
        protected override void OnClosed(EventArgs e)
            {
            base.OnClosed(e);
            m_wndHelper.Detach();
            m_wndHelper.Dispose();
            s_window = null;
            }

        /// <summary>
        /// The analytics call is awaited first, but it catches its own errors and returns false, so
        /// a failed post does not stop the help file from opening.
        /// </summary>
        private async void MenuItemPDF_Click(object sender, RoutedEventArgs e)
            {
            await Methods.SendGA("HelpDoc");

            string docLocation;
            // Takes the full path of the running assembly and strips the assembly file name, which
            // leaves its folder; the PDF is expected next to the DLL.
            docLocation = System.Reflection.Assembly.GetExecutingAssembly().Location.Replace("ZalraDex.dll", "");
            docLocation = docLocation + "ZalraDex.pdf";
            if (System.IO.File.Exists(docLocation))
                System.Diagnostics.Process.Start(docLocation);
            else MessageBox.Show("Help file not found at: " + docLocation);
            }

        private async void MenuItemVideo_Click(object sender, RoutedEventArgs e)
            {
            await Methods.SendGA("HelpVideo");

            System.Diagnostics.Process.Start("https://youtu.be/flFBS1WldM0");
            }

        private async void MenuItemAbout_Click(object sender, RoutedEventArgs e)
            {
            await Methods.SendGA("AboutDlg");

            var about = new About();
            about.ShowDialog();
            }

        /// <summary>
        /// Reloads both lists, because the point reader also resets GeometryHelper.m_activeModel
        /// and the feature filter list.
        /// </summary>
        private void Button_ReadPoints_Click(object sender, RoutedEventArgs e)
            {
            Methods.SOLRIMEXGetPoints();
            Methods.SOLRIMEXGetAlignments();
            }

        private void Button_ReadAlignments_Click(object sender, RoutedEventArgs e)
            {
            Methods.SOLRIMEXGetAlignments();
            }

        /// <summary>
        /// Zooms the first open view to the one selected point; no selection or more than one
        /// selection only shows a message.
        /// </summary>
        private void Button_WindowPoint_Click(object sender, RoutedEventArgs e)
            {
            int pointCount = s_window.dataGrid_PointList.SelectedItems.Count;
            if (pointCount == 0)
                {
                MessageBox.Show("Please select a point from the list");
                return;
                }
            else if (pointCount == 1)
                {
                var pointSelect = s_window.dataGrid_PointList.SelectedItem;
                if (pointSelect != null)
                    {
                    // The grid rows are PointInfo objects, and PointX/Y/Z hold master-unit values
                    // rounded to the file precision.
                    PointInfo pointInfo = (PointInfo)pointSelect;

                    DgnModel model = Session.Instance.GetActiveDgnModel();
                    DgnFile dgnFile = Session.Instance.GetActiveDgnFile();
                    DPoint3d point = DPoint3d.Zero;
                    DPoint3d viewmin = DPoint3d.Zero;
                    DPoint3d viewmax = DPoint3d.Zero;
                    double viewsize = 25;

                    // Multiplies by Globals.uor to turn master units back into design-file units,
                    // the units the view geometry uses.
                    point.X = pointInfo.PointX * Globals.uor;
                    point.Y = pointInfo.PointY * Globals.uor;
                    point.Z = pointInfo.PointZ * Globals.uor;
                    // Builds a square 24000 units wide around the point, at the point's elevation.
                    viewmin.X = point.X - 12000;
                    viewmin.Y = point.Y - 12000;
                    viewmin.Z = point.Z;
                    viewmax.X = point.X + 12000;
                    viewmax.Y = point.Y + 12000;
                    viewmax.Z = point.Z;

                    // Worked numbers: viewmin minus point is (-12000, -12000, 0), and times 25
                    // that is (-300000, -300000, 0), so the view origin sits that far below and
                    // left of the point.
                    DPoint3d viewCenter = DPoint3d.Multiply(DPoint3d.Subtract(viewmin, point), viewsize);
                    DPoint3d viewOrigin = DPoint3d.Add(point, viewCenter);
                    // The extent becomes (24000, 24000, 0) times 25, which is (600000, 600000, 0),
                    // centred on the point by the origin above.
                    viewmax = DPoint3d.Multiply(DPoint3d.Subtract(viewmax, viewmin), viewsize);

                    ViewGroup viewGroup = dgnFile.GetViewGroups().GetActive();
                    int selectView;
                    // Uses the first open view in the active view group; the new geometry is
                    // written into that view's information.
                    viewGroup.FindFirstOpenView(out selectView);
                    ViewInformation viewInformation = viewGroup.GetViewInformation(selectView);
                    viewInformation.SetGeometry(viewOrigin, viewmax, DMatrix3d.Identity);

                    ViewGroup copyViewGroup = new ViewGroup(model, true, "Transient View Group", false);
                    ViewGroupCopyOptions copyOptions = new ViewGroupCopyOptions();
                    copyOptions.NewName = "Transient View Group";
                    viewGroup.From(viewGroup, copyOptions);
                    viewGroup.SetViewInformation(viewInformation, selectView);
                    model.GetDgnFile().GetViewGroups().
                        MakeActive(viewGroup, false);
                    // Makes the host redraw the view so the new origin and extent show on screen.
                    Session.Instance.Keyin("update view extended");
                    }
                }
            else
                {
                MessageBox.Show("More than one point is selected");
                return;
                }
            }

        private void Button_SelectPoints_Click(object sender, RoutedEventArgs e)
            {
            }

        /// <summary>
        /// Reports the distance and direction for each pair of consecutive selected points, in
        /// selection order; with three points it gives A to B and B to C.
        /// </summary>
        private void Button_Inverse_Click(object sender, RoutedEventArgs e)
            {
            int pointCount = s_window.dataGrid_PointList.SelectedItems.Count;
            int dPrecision = GeometryHelper.GetDesignFilePrecision();
            DgnModel activeModel = Session.Instance.GetActiveDgnModel();
            ConsensusConnection dgnConnection = new ConsensusConnection(activeModel);
            // Fewer than two selected points only beeps and shows a message.
            if (pointCount >= 2)
                {
                s_window.textBox_Output.AppendText("\n");
                for (int i = 0; i < pointCount-1; i++)
                    {
                    var start = s_window.dataGrid_PointList.SelectedItems[i];
                    PointInfo startPT = (PointInfo)start;
                    var end = s_window.dataGrid_PointList.SelectedItems[i+1];
                    PointInfo endPT = (PointInfo)end;
                    // Z is set to 0, so the distance is the horizontal distance in master units,
                    // which is also the unit of PointX and PointY.
                    DPoint3d pointA = new DPoint3d() { X = startPT.PointX, Y = startPT.PointY, Z = 0 };
                    DPoint3d pointB = new DPoint3d() { X = endPT.PointX, Y = endPT.PointY, Z = 0 };
                    Line ipLine = new Line(pointA, pointB);
                    string direction = GeometryHelper.FormatDirection(ipLine.Direction);
                    // Rounds to the design-file precision, and the "N" format then prints that
                    // many decimals with group separators; with precision 3, 1234.5678 gives
                    // "1,234.568".
                    double distance = Math.Round(ipLine.Length, dPrecision);
                    string sformat = string.Format("N{0:D}", dPrecision);
                    string d = distance.ToString(sformat);
                    string inverse = "Inverse " + startPT.PointName + " to " + endPT.PointName + ": Distance = " + d + " Direction = " + direction + "\n";
                    s_window.textBox_Output.AppendText(inverse);
                    }
                s_window.textBox_Output.ScrollToEnd();
                return;
                }
            else   
                {
                Console.Beep();
                MessageBox.Show("Please select two points from the list");
                return;
                }
            }

        /// <summary>
        /// Sets the filter flag before reloading, so ReadSurveyPoints reads it during this reload;
        /// checked means every survey point is listed.
        /// </summary>
        private void CheckBox_SurveyPoints_Checked(object sender, RoutedEventArgs e)
            {
            Globals.allPoints = true;
            Methods.SOLRIMEXGetPoints();
            }

        /// <summary>
        /// When unchecked, only survey points whose feature is in the control feature list are
        /// loaded.
        /// </summary>
        private void CheckBox_SurveyPoints_UnChecked(object sender, RoutedEventArgs e)
            {
            Globals.allPoints = false;
            Methods.SOLRIMEXGetPoints();
            }

        private void Button_Clear_Click(object sender, RoutedEventArgs e)
            {
            s_window.textBox_Output.Clear();
            }

        /// <summary>
        /// Needs exactly one selected alignment and at least one selected point; otherwise it beeps
        /// and returns.
        /// </summary>
        private void Button_STAOFF_Click(object sender, RoutedEventArgs e)
            {
            int alignmentCount = s_window.dataGrid_Alignments.SelectedItems.Count;
            int pointCount = s_window.dataGrid_PointList.SelectedItems.Count;

            if (alignmentCount != 1)
                {
                Console.Beep();
                MessageBox.Show("Select an alignment for the Report");
                return;
                }

            if (pointCount <= 0)
                {
                Console.Beep();
                MessageBox.Show("Select the points for the Report");
                return;
                }

            var alignment = s_window.dataGrid_Alignments.SelectedItem;
            AlignmentInfo alignmentInfo = (AlignmentInfo)alignment;
            // Each grid row carries the alignment object itself, so its geometry can be queried
            // without reading the model again.
            Alignment peltelinAlignment = alignmentInfo.Alignment;
            s_window.textBox_Output.AppendText("\n");

            for (int i = 0; i < pointCount; i++)
                {
                string alignmentName = alignmentInfo.AlignmentName;
                var point = s_window.dataGrid_PointList.SelectedItems[i];
                PointInfo pointInfo = (PointInfo)point;

                //Getting Northing and Easting from UORs
                DPoint3d pointA = new DPoint3d() { X = GeometryHelper.ConvertUORToMeter(pointInfo.Easting), Y = GeometryHelper.ConvertUORToMeter(pointInfo.Northing) };
                // Easting and Northing hold raw design-file coordinates, so they are converted
                // first; the point's Z stays 0, which makes the projection horizontal.
                string sta = GeometryHelper.GetStation(peltelinAlignment, pointA);

                // Projects the point at right angles onto the alignment to get the offset; a point
                // beyond either end falls on the alignment's extension.
                LinearPoint linearPoint = peltelinAlignment.LinearGeometry.ProjectPointOnPerpendicular(pointA);
                double offset = linearPoint.Offset;
                // A point off the ends uses the offset measured to the extension, and its line is
                // marked with "(extended)".
                if (linearPoint.IsOnExtension)
                    {
                    offset = linearPoint.OffsetOnExtension;
                    alignmentName = alignmentName + " (extended)";
                    }
                string off = GeometryHelper.FormatDistance(offset);
                string staOff = "Point " + pointInfo.PointName + " Station " + sta + ", Offset " + off + ", Alignment " + alignmentName + "\n";
                s_window.textBox_Output.AppendText(staOff);
                }

            s_window.textBox_Output.ScrollToEnd();
            return;
            }

        /// <summary>
        /// Builds a CSV line for each selected point, then saves it to a location chosen from the
        /// workset setup.
        /// </summary>
        private void Button_Report_Click(object sender, RoutedEventArgs e)
            {
            // Sets Globals.isPW before GetWorkSet, which picks its branch from that flag; the
            // return value is not checked.
            Methods.CheckifPW();
            bool isWorkset = Methods.GetWorkSet();
            int pointCount = s_window.dataGrid_PointList.SelectedItems.Count;
            StringBuilder csvContent = new StringBuilder();
            if (pointCount >= 1)
                {
                for (int i = 0; i < pointCount; i++)
                    {

                    var point = s_window.dataGrid_PointList.SelectedItems[i];
                    PointInfo pointInfo = (PointInfo)point;

                    string pName = pointInfo.PointName.ToString();
                    string pY = pointInfo.PointY.ToString();
                    string pX = pointInfo.PointX.ToString();
                    string pZ = pointInfo.PointZ.ToString();
                    string pF = pointInfo.PointFeatureName.ToString();
                    // Columns are name, Y, X, Z and feature, so northing comes before easting; no
                    // header row is written, and numbers use the current culture's format.
                    string pFormat = $"{pName},{pY},{pX},{pZ},{pF}";

                    csvContent.AppendLine(pFormat);
                    }
                }
            else
                {
                Console.Beep();
                MessageBox.Show("Select the points for the Report");
                return;
                }

            //If connected with ProjectWise
            if (isWorkset == true)
                {
                if (Globals.isPW == true)
                    {
                    IntPtr hwnd = new System.Windows.Interop.WindowInteropHelper(System.Windows.Window.GetWindow(this)).Handle;
                    int theObjectId = Globals.PIDFolderID;
                    int theObjectRevisionId = -1;
                    // The CSV goes to a temporary file, which the save dialog call receives as the
                    // source document.
                    String tmpFullFilePath = Path.GetTempPath() + @"TempPointReport.csv";
                    StringBuilder outPath = new StringBuilder(1024);
                    uint saveDialogFlags = 2241;
                    // Writing the temp file must come before the dialog call, and deleting it
                    // afterwards leaves no copy in the temp folder whatever the dialog returned.
                    File.WriteAllText(tmpFullFilePath, csvContent.ToString());
                    var retSave = ODOTPWWrappers.PWWrappers.aaApi_SaveDocumentDlg2(System.IntPtr.Zero, NULL,
                    saveDialogFlags, ref theObjectId, ref theObjectRevisionId, tmpFullFilePath, "PointReport.csv", "PointReport",
                    "PointReport.csv", "CSV (Comma delimited) (*.csv)", System.IntPtr.Zero, System.IntPtr.Zero, outPath,1024);
                    File.Delete(tmpFullFilePath);
                    return;
                    }
                else // IF Nested Worksets
                    {
                    // Starts the dialog in a fixed reports subfolder below Globals.PIDFolder.
                    string reportFolder = Globals.PIDFolder + @"300-Survey\SurveyData\Reports\";
                    SaveFileDialog saveFileDialog1 = new SaveFileDialog();
                    saveFileDialog1.Filter = "CSV Files (.csv)|*.csv|All Files (*.*)|*.*";
                    saveFileDialog1.DefaultExt = ".csv";
                    saveFileDialog1.InitialDirectory = reportFolder;
                    saveFileDialog1.Title = "Save CSV File";
                    // Writes only when the user confirms; cancelling discards the report.
                    if (saveFileDialog1.ShowDialog() == true)
                        {
                        reportFolder = saveFileDialog1.FileName;
                        File.WriteAllText(reportFolder, csvContent.ToString());
                        }
                    }
                }
            else
                {
                // When no workset is found the CSV is built but not saved anywhere.
                return;
                }
            }

        /// <summary>
        /// Opens the labelling dialog for the selected points and gives it the current alignments
        /// for its combo box.
        /// </summary>
        private void Button_Label_Points(object sender, RoutedEventArgs e)
            {
            var selectedItems = s_window.dataGrid_PointList.SelectedItems;
            // OfType keeps only PointInfo rows, so any other row type in the selection is dropped
            // before the count check.
            List<PointInfo> allPoints = selectedItems.OfType<PointInfo>().ToList();
            // Check if at least one point has been selected
            if (allPoints.Count is 0)
                {
                MessageBox.Show(@"Please select points to continue.", @"No Points Selected", MessageBoxButton.OK, MessageBoxImage.Information);
                return;
                }
            var labelWindow = new PointAnnotationWindow(allPoints);
            labelWindow.ComboBoxAlignments.ItemsSource = Globals.alignmentsList;
            labelWindow.ShowDialog();
            }
        }


    public class Methods
        {
        /// <summary>
        /// Appends every named 2D point entity of the model's active geometric model to
        /// Globals.pointsList; it never clears the list, so callers do.
        /// </summary>
        public static void ReadGeometryPoints(DgnModel dgnModel, string dgnFileName)
            {
            using (var dgnConnection = new ConsensusConnection(dgnModel))
                {
                if (dgnConnection != null)
                    {
                    GeometricModel geoModel = dgnConnection.GetActiveGeometricModel();
                    int dPrecision = GeometryHelper.GetDesignFilePrecision();
                    if (geoModel != null)
                        {
                        foreach (PointEntity2d point in geoModel.PointEntities2d)
                            {
                            // Point entities with an empty name are skipped.
                            if (point.Name != "")
                                {
                                // Keeps only the text after the last backslash of the feature
                                // name, so "A\\B\\CP" is stored as "CP"; a name without a
                                // backslash is kept whole.
                                string[] files = point.FeatureName.Split('\\');
                                var postName = files[files.Count() - 1];
                                // PointX/Y/Z are divided by Globals.uor and rounded for display,
                                // while Easting, Northing and Elevation keep the raw design-file
                                // coordinates used by the station/offset report.
                                PointInfo p = new PointInfo
                                    {
                                    PointName = point.Name,
                                    PointFeatureName = postName,
                                    PointDescription = point.Description,
                                    PointDGNFileName = dgnFileName,
                                    PointX = Math.Round(point.Coordinates.X / Globals.uor,dPrecision),
                                    PointY = Math.Round(point.Coordinates.Y / Globals.uor, dPrecision),
                                    PointZ = Math.Round(point.Coordinates.Z / Globals.uor, dPrecision),
                                    Northing = point.Coordinates.Y,
                                    Easting = point.Coordinates.X,
                                    Elevation = point.Coordinates.Z,
                                    ElementId = point.Element.ElementId,
                                    PointType = "Geometry"
                                    };
                                Globals.pointsList.Add(p);
                                }
                            }
                        return;
                        }
                    }
                }
            }

        /// <summary>
        /// Loads control feature names into Globals.SurveyFeatureNames. Returns false and shows a
        /// message when no list file is found. SOLRIMEXGetPoints then skips survey points entirely.
        /// </summary>
        public static bool GetControlFeatures()
            {
            // Searches in order: the folder named by the PELTELIN_SurveyPointFeatureList variable,
            // then the assembly's folder; NoViable turns true once a file is found, and that stops
            // the second search.
            string SurveyFeatureListPath = System.Reflection.Assembly.GetExecutingAssembly().Location;
            bool SurveyCodeStandard = ConfigurationManager.IsVariableDefined("PELTELIN_SurveyPointFeatureList");
            bool NoViable = false;

            if (SurveyCodeStandard == true)
                {
                SurveyFeatureListPath = ConfigurationManager.
                    GetVariable("PELTELIN_SurveyPointFeatureList") + "SurveyControlPointFeatureList.csv";
                if (System.IO.File.Exists(SurveyFeatureListPath))
                    {
                    NoViable = true;
                    }
                }
            if (!NoViable)
                {
                SurveyFeatureListPath = (System.Reflection.Assembly.GetExecutingAssembly().Location.
                Replace("ZalraDex.dll", "")) + "SurveyControlPointFeatureList.csv";
                if (System.IO.File.Exists(SurveyFeatureListPath))
                    {
                    NoViable = true;
                    }
                }

            // When neither location has the file, the path is left at the assembly-folder
            // candidate, so this test fails and the method returns false.
            if (System.IO.File.Exists(SurveyFeatureListPath))
                {
                StreamReader sr = new StreamReader(File.OpenRead(SurveyFeatureListPath));
                while (!sr.EndOfStream)
                    {
                    // Every comma-separated cell on every line is added as a name, including empty
                    // cells and repeats.
                    string[] FeatureLine = sr.ReadLine().Split(',');
                    foreach (string feature in FeatureLine)
                        Globals.SurveyFeatureNames.Add(feature);
                    }
                return true;
                }
            else
                {
                System.Windows.MessageBox.Show("The SurveyControlPointList.csv file does not exist.");
                return false;
                }
            }

        /// <summary>
        /// Appends survey points from every element of the model to Globals.pointsList; elements
        /// that are not survey points give a null result and are skipped.
        /// </summary>
        public static void ReadSurveyPoints(DgnModel dgnModel, string dgnFileName)
            {
            // Reads the feature names once into an array before the loop, so every element is
            // matched against the same list.
            var j = dgnModel.AsDgnModel().GetElements();
            var FeatureNames = Globals.SurveyFeatureNames.ToArray();
            foreach (var c in j)
                {
                // A new connection is opened and disposed for each element.
                using (var dgnConnection = new ConsensusConnection(dgnModel))
                    {
                    var surveyPoint = SurveyPoint.CreateFromElement(dgnConnection, c);
                    var surveyChain = SurveyChain.CreateFromElement(dgnConnection, c);
                    int dPrecision = GeometryHelper.GetDesignFilePrecision();
                    if (surveyPoint != null)
                        {
                        // With allPoints set, every survey point is added and the feature list is
                        // ignored.
                        if (Globals.allPoints)
                            {
                            PointInfo p = new PointInfo
                                {
                                PointName = surveyPoint.Name,
                                PointFeatureName = surveyPoint.Feature,
                                PointDescription = surveyPoint.Description,
                                PointDGNFileName = dgnFileName,
                                PointX = Math.Round(surveyPoint.Easting / Globals.uor, dPrecision),
                                PointY = Math.Round(surveyPoint.Northing / Globals.uor, dPrecision),
                                PointZ = Math.Round(surveyPoint.Elevation / Globals.uor, dPrecision),
                                Easting = surveyPoint.Easting ,
                                Northing = surveyPoint.Northing ,
                                Elevation = surveyPoint.Elevation ,
                                ElementId = surveyPoint.Element.ElementId,
                                PointType = "Survey"
                                };
                            Globals.pointsList.Add(p);        
                            }
                        else
                            {
                            string surveyPointFeature = surveyPoint.Feature;
                            foreach (string featureName in FeatureNames)
                                {
                                // Matching is an exact, case-sensitive string comparison; a
                                // feature name listed twice in the file adds the same point twice.
                                if (featureName == surveyPointFeature)
                                    {
                                    PointInfo p = new PointInfo
                                        {
                                        PointName = surveyPoint.Name,
                                        PointFeatureName = surveyPoint.Feature,
                                        PointDescription = surveyPoint.Description,
                                        PointDGNFileName = dgnFileName,
                                        PointX = Math.Round(surveyPoint.Easting / Globals.uor, dPrecision),
                                        PointY = Math.Round(surveyPoint.Northing / Globals.uor, dPrecision),
                                        PointZ = Math.Round(surveyPoint.Elevation / Globals.uor, dPrecision),
                                        Easting = surveyPoint.Easting,
                                        Northing = surveyPoint.Northing,
                                        Elevation = surveyPoint.Elevation,
                                        ElementId = surveyPoint.Element.ElementId,
                                        PointType = "Survey"
                                        };
                                    Globals.pointsList.Add(p);
                                    }
                                }
                            }
                        }
                    }
                }
            }

        /// <summary>
        /// Appends every alignment of the active geometric model whose IsFinalElement is true; the
        /// list is not cleared here.
        /// </summary>
        public static void ReadAlignments(DgnModel dgnModel)
            {
            using (var dgnConnection = new ConsensusConnection(dgnModel))
                {
                if (dgnConnection != null)
                    {
                    GeometricModel geoModel = dgnConnection.GetActiveGeometricModel();
                    if (geoModel != null)
                        {
                        foreach (Alignment alignment in geoModel.Alignments)
                            {
                            if (alignment.IsFinalElement)
                                {
                                AlignmentInfo p = new AlignmentInfo
                                    {
                                    AlignmentName = alignment.Name,
                                    Alignment = alignment
                                    };
                                Globals.alignmentsList.Add(p);
                                }
                            }
                        return;
                        }
                    }
                }
            }

        /// <summary>
        /// Rebuilds the point list: it clears it, reloads the feature filter, then reads the active
        /// model and each attachment.
        /// </summary>
        public static void SOLRIMEXGetPoints()
            {
            Globals.pointsList.Clear();
            // Stores the active model in shared GeometryHelper state, which later code reads as
            // the current model.
            GeometryHelper.m_activeModel = Session.Instance.GetActiveDgnModel();
            Globals.SurveyFeatureNames.Clear();
            // The features are cleared and reloaded on each refresh, so edits to the CSV take
            // effect on the next reload; a false result skips every survey point read below.
            Globals.readSurveyCodes = GetControlFeatures();
            //Gets the file and model of the active designfile
            string fileName = Session.Instance.GetActiveFileName();
            // Takes the part of the active file path after the last backslash and tags each point
            // with it.
            string[] files = fileName.Split('\\');
            string baseDgnName = files[files.Count() - 1];
            ReadGeometryPoints(GeometryHelper.m_activeModel, baseDgnName);
            if (Globals.readSurveyCodes)
                {
                ReadSurveyPoints(GeometryHelper.m_activeModel, baseDgnName);
                }

            // Attachments are read with their own file names, so each point shows which file it
            // came from.
            foreach (DgnAttachment dgnAttachment in GeometryHelper.m_activeModel.GetDgnAttachments())
                {
                string[] attachmentPathParts = dgnAttachment.AttachFileName.Split('\\');
                var attachmentFileName = attachmentPathParts[attachmentPathParts.Count() - 1];

                // An attachment whose model or contents fail to load is skipped, and the rest are
                // still read.
                try
                    {
                    var dgnModel = dgnAttachment.GetDgnModel();
                    ReadGeometryPoints(dgnModel, attachmentFileName);
                    if (Globals.readSurveyCodes)
                        {
                        ReadSurveyPoints(dgnModel, attachmentFileName);
                        }
                    }
                catch (Exception)
                    {
                    continue;
                    }
                }
            }
             
        /// <summary>
        /// Clears and rebuilds the alignment list from the active model and its attachments,
        /// skipping any attachment that throws.
        /// </summary>
        public static void SOLRIMEXGetAlignments()
            {
            Globals.alignmentsList.Clear();
            GeometryHelper.m_activeModel = Session.Instance.GetActiveDgnModel();
            ReadAlignments(GeometryHelper.m_activeModel);
            foreach (DgnAttachment dgnAttachment in GeometryHelper.m_activeModel.GetDgnAttachments())
                {
                try
                    {
                    var dgnModel = dgnAttachment.GetDgnModel();
                    ReadAlignments(dgnModel);
                    }
                catch
                    {
                    continue;
                    }
                }
            }

         /// <summary>
         /// Returns true only when the post succeeds with status 200; it returns false for opt-out,
         /// for other statuses and for any exception.
         /// </summary>
         public static async System.Threading.Tasks.Task<Boolean> SendGA(string eventName)
            {
            // When this check fails nothing is sent.
            if (GA.GAMethods.sendAnalyticsCheck())
                {
                try
                    {
                    System.Net.Http.HttpContent content = GA.GAMethods.getHTTPvalue(Globals.googleVersion, Globals.googleTrackingID, Globals.googleT, Globals.googleAppStandard, Globals.AppName, Globals.AppVersion, eventName);
                    var response = await Globals.client.PostAsync("https://www.google-analytics.com/collect", content);

                    if (response.StatusCode == System.Net.HttpStatusCode.OK)
                        {
                        return true;
                        }
                    else
                        {
                        return false;
                        }
                    }
                catch (Exception)
                    {
                    return false;
                    }
                }
            else
                {
                //User Opted Out of Google Analytics, no event sent.
                return false;
                }
            }

        //Check if ProjectWise Add-On is loaded and if it is connected to ProjectWise
        public static bool CheckifPW()
            {
            // Sets Globals.isPW from whether PW_WORKDIR is defined; the result reports only
            // whether the check ran, since false comes back only when the configuration lookup
            // throws.
            try
                {
                if (ConfigurationManager.IsVariableDefined("PW_WORKDIR") == true)
                    //ProjectWise PW_WORKDIR
                    {
                    Globals.isPW = true;
                    }
                else
                    {
                    Globals.isPW = false;
                    }
                }
            catch (Exception)
                {
                return false;
                }
            return true;
            }

        //Checks the ProjectWise Folder or Nested Workset Folder 
        public static bool GetWorkSet()
            {
            // Returns true only when _USTN_WORKSETROOT is defined, not empty and resolves; any
            // lookup or conversion error is caught and returns false.
            var wkSetLocation = "";

            try
                {
                if (ConfigurationManager.IsVariableDefined("_USTN_WORKSETROOT") == true)
                    {
                    wkSetLocation = ConfigurationManager.GetVariable("_USTN_WORKSETROOT");
                    if (wkSetLocation != "")
                        {
                        if (Globals.isPW == true)
                            {
                            // Normalises slashes so the path can be trimmed and split on
                            // backslashes.
                            wkSetLocation = wkSetLocation.Replace('/', '\\');
                            // Keeps only the digits of the last folder name as the folder ID; for
                            // a root ending in "ab123\\" the ID is 123, and a name with no digits
                            // makes the conversion throw, so the method returns false.
                            Globals.PIDFolderID = Convert.ToInt32(new string(System.IO.Path.GetFileName(
                                wkSetLocation.TrimEnd('\\')).Where(c => char.IsDigit(c)).ToArray()));         
                            // A null folder address means the ID could not be resolved, so the
                            // method returns false.
                            Globals.PIDFolderPath = ODOTPWWrappers.PWHelpers.getPWFolderAddress(Globals.PIDFolderID);                          
                            if (Globals.PIDFolderPath == null)
                                return false;
                            StringBuilder sbProjectName = new StringBuilder(1024);
                            bool gotProjectPath = ODOTPWWrappers.PWWrappers.aaApi_GetProjectNamePath2(
                                Globals.PIDFolderID, false, '\\', sbProjectName, 1024);                  
                            if (gotProjectPath != true)
                                return false;
                            // The project path gets a trailing backslash, so the report subfolder
                            // can be appended to it directly.
                            Globals.PIDFolder = sbProjectName + "\\";
                            return true;
                            }
                        else
                            {
                            //Nested Folders
                            if (System.IO.Directory.Exists(wkSetLocation))
                                {
                                // Without the remote connection the workset root must be an
                                // existing local directory, and the ID is set to -1.
                                Globals.PIDFolderID = -1;
                                Globals.PIDFolderPath = wkSetLocation;
                                return true;
                                }
                            return false;
                            }
                        }
                    return false;
                    }
                return false;
                }
            catch (Exception)
                {
                return false;
                }                
            }
        }
    }
