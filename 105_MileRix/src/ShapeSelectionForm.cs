/*
 * Drives a chain of four drop-down lists that let the user pick a steel section, first by type and
 * then by the numeric parts of its designation, and stores the picked section in shared SteelData
 * state for placement. Picking a type fills SteelData.selectionCollection with that type's shapes
 * and fills the size list with distinct size tokens. Each later list is filled by splitting shape
 * names on delimiterChars and matching the tokens already chosen, which are kept in
 * SteelData.combinedSelection. Each handler resets every list and stored choice to its right
 * before parsing, and the later lists stay disabled until the earlier ones are chosen. Once the
 * chosen tokens complete a name, combinedName rebuilds it and the shape with that name becomes
 * SteelData.shapeSelection. A menu item can replace the loaded table with an xlsx, txt or stbl
 * file, or with a zip that holds a single file.
 */
namespace MileRix
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Windows.Forms;
    using Bentley.MstnPlatformNET.WinForms;
    using Bentley.DgnPlatformNET;
    using Bentley.MstnPlatformNET.InteropServices;
    using System.IO;
    using System.Text.RegularExpressions;
    using System.IO.Compression;

    public partial class ShapeSelectionForm : Adapter
    {
        /// <summary>
        /// Default table name, looked for beside the executing assembly; the load-table menu item
        /// replaces it with the picked file's name, or with the entry name of an extracted zip.
        /// </summary>
        private string loadedfilename = "aisc-shapes-database-v15.0.xlsx";
        /// <summary>
        /// Extension of the file picked from the menu; it decides which reader is called, and it
        /// stays null until a file has been picked.
        /// </summary>
        private string loadedfileextension;
        /// <summary>
        /// Folder of the running assembly, so the default table is found next to the add-in
        /// wherever it is installed; it is replaced by the folder of a file picked from the menu.
        /// </summary>
        private string loadedfoldername = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location);

        /// <summary>
        /// Used for dividing the string name of the shape to obtain specific dimension information.
        /// </summary>
        private string[] delimiterChars = { "Pipe", "STD", "XXS", "XS", "L", "HP", "ST", "S", "MC", "MT", "M", "C", "WT", "W", "HSS", "X" };

        /// <summary>
        /// Builds the controls and wires their events through the designer-generated
        /// InitializeComponent; the lists are not filled until the Load event.
        /// </summary>
        public ShapeSelectionForm()
        {
            this.InitializeComponent();
        }

        /// <summary>
        /// This method is called when the dialog is initialized.
        /// </summary>
        private void ShapeSelectionForm_Load(object sender, EventArgs e)
        {
            //This adds a string to the dialog name.
            this.Text = "MileRix (v.1.52)";

            // The table is read before the type list is filled, so SteelData's shape lists are
            // ready by the time a type is picked; the path joins the folder and name fields with a
            // forward slash.
            SteelData.ReadXLSXFile(loadedfoldername + "/" + loadedfilename, 2);

            //This adds items to the first combobox.
            type_Combobox.Items.Add("W");
            // Each item text must match a case label in comboBox1_SelectedIndexChanged and in
            // combinedName; a text that matches neither falls to their default branches, which
            // disable the later lists or build a name with no prefix.
            type_Combobox.Items.Add("WT");
            type_Combobox.Items.Add("MT");
            type_Combobox.Items.Add("C");
            type_Combobox.Items.Add("MC");
            type_Combobox.Items.Add("S");
            type_Combobox.Items.Add("ST");
            type_Combobox.Items.Add("HP");
            type_Combobox.Items.Add("M");
            type_Combobox.Items.Add("L");
            // The three pipe codes exist only in this list; combinedName turns each into the Pipe
            // prefix, followed by the size and then a weight suffix of STD, XS or XXS.
            type_Combobox.Items.Add("PSTD");
            type_Combobox.Items.Add("PXS");
            type_Combobox.Items.Add("PXXS");
            // Both HSS codes build the same HSS name prefix in combinedName; they differ only in
            // which shape list and picture they select.
            type_Combobox.Items.Add("HSSS");
            type_Combobox.Items.Add("HSSR");

            // Shows the first instruction in the platform's prompt field; each later step replaces
            // it with the next instruction.
            NotificationManager.OutputPrompt("Select the shape type.");
        }

        /// <summary>
        /// Keyboard-hook handler: pressing the left Ctrl key moves focus to the size list and opens
        /// its drop-down.
        /// </summary>
        private void _listener_OnKeyPressed(object sender, DesktopWPFAppLowLevelKeyboardHook.KeyPressedArgs e)
        {
            if (e.KeyPressed == System.Windows.Input.Key.LeftCtrl)
            {
                name_Combobox.Focus();
                name_Combobox.DroppedDown = true;
            }
        }

        /// <summary>
        /// This method is called when the first combobox's value changes.
        /// </summary>
        private void comboBox1_SelectedIndexChanged(object sender, EventArgs e)
        {
            // A new type makes every later choice invalid, so the three downstream lists, their
            // stored tokens and their collections are emptied before parsing; parseShapeFirstTime
            // only appends to firstSelectionCollection, so without this the previous type's sizes
            // would stay mixed in.
            name_Combobox.Items.Clear();
            comboBox3.Items.Clear();
            comboBox4.Items.Clear();
            // Only the size list is enabled here; the third and fourth lists are enabled by the
            // later handlers, once the chosen name is known to have more parts.
            name_Combobox.Enabled = true;
            comboBox3.Enabled = false;
            comboBox4.Enabled = false;
            SteelData.combinedSelection.secondBox = null;
            SteelData.combinedSelection.thirdBox = null;
            SteelData.combinedSelection.fourthBox = null;
            SteelData.firstSelectionCollection.Clear();
            SteelData.secondSelectionCollection.Clear();
            SteelData.thirdSelectionCollection.Clear();

            ComboBox cb = (ComboBox)sender;
            //This sets the value of the string firstBox to the selected value within the first combobox.
            SteelData.combinedSelection.firstBox = cb.Text;
            //This hides the double angle checkbox until it needs to be shown, and also sets it to unchecked.  
            chkbox_DoubleAngle.Visible = false;
            // Unchecking a checked box raises CheckedChanged, which resets SteelData.ellDouble to
            // false.
            chkbox_DoubleAngle.CheckState = CheckState.Unchecked;

            //Depending upon which dropdown value is selected, the multiple steel data lists are added to the firstSelectionCollection to display in the second combobox.
            switch (cb.Text)
            {
                // Each case passes the matching SteelData list to parseShapeFirstTime and shows
                // the family's picture and label; MC reuses the C picture.
                case "W":
                    parseShapeFirstTime(SteelData.w);
                    pb_Shapes.Image = global::MileRix.Properties.Resources.ShapeW;
                    lbl_ShapeName.Text = "Rolled Shapes";
                    NotificationManager.OutputPrompt("Shape Type Selected: W (Rolled Shapes)");
                    break;
                case "WT":
                    parseShapeFirstTime(SteelData.wt);
                    pb_Shapes.Image = global::MileRix.Properties.Resources.ShapeWT;
                    lbl_ShapeName.Text = "Structural Tees";
                    NotificationManager.OutputPrompt("Shape Type Selected: WT (Structural Tees)");
                    break;
                case "MT":
                    parseShapeFirstTime(SteelData.mt);
                    pb_Shapes.Image = global::MileRix.Properties.Resources.ShapeMT;
                    lbl_ShapeName.Text = "Structural Tees";
                    NotificationManager.OutputPrompt("Shape Type Selected: MT (Structural Tees)");
                    break;
                case "C":
                    parseShapeFirstTime(SteelData.c);
                    pb_Shapes.Image = global::MileRix.Properties.Resources.ShapeC;
                    lbl_ShapeName.Text = "Channels";
                    NotificationManager.OutputPrompt("Shape Type Selected: C (Channels)");
                    break;
                case "MC":
                    parseShapeFirstTime(SteelData.mc);
                    pb_Shapes.Image = global::MileRix.Properties.Resources.ShapeC;
                    lbl_ShapeName.Text = "Channels";
                    NotificationManager.OutputPrompt("Shape Type Selected: MC (Channels)");
                    break;
                case "S":
                    parseShapeFirstTime(SteelData.s);
                    pb_Shapes.Image = global::MileRix.Properties.Resources.ShapeS;
                    lbl_ShapeName.Text = "Rolled Shapes";
                    NotificationManager.OutputPrompt("Shape Type Selected: S (Rolled Shapes)");
                    break;
                case "ST":
                    parseShapeFirstTime(SteelData.st);
                    pb_Shapes.Image = global::MileRix.Properties.Resources.ShapeST;
                    lbl_ShapeName.Text = "Structural Tees";
                    NotificationManager.OutputPrompt("Shape Type Selected: ST (Structural Tees)");
                    break;
                case "HP":
                    parseShapeFirstTime(SteelData.hp);
                    pb_Shapes.Image = global::MileRix.Properties.Resources.ShapeHP;
                    lbl_ShapeName.Text = "Rolled Shapes";
                    NotificationManager.OutputPrompt("Shape Type Selected: HP (Rolled Shapes)");
                    break;
                case "M":
                    parseShapeFirstTime(SteelData.m);
                    pb_Shapes.Image = global::MileRix.Properties.Resources.ShapeM;
                    lbl_ShapeName.Text = "Rolled Shapes";
                    NotificationManager.OutputPrompt("Shape Type Selected: M (Rolled Shapes)");
                    break;
                case "L":
                    parseShapeFirstTime(SteelData.l);
                    pb_Shapes.Image = global::MileRix.Properties.Resources.ShapeL;
                    lbl_ShapeName.Text = "Angles";
                    // Only angles show the Double checkbox; every other type keeps it hidden and
                    // unchecked after the reset above.
                    chkbox_DoubleAngle.Visible = true;
                    NotificationManager.OutputPrompt("Shape Type Selected: L (Angles)");
                    break;
                case "PSTD":
                    parseShapeFirstTime(SteelData.pstd);
                    pb_Shapes.Image = global::MileRix.Properties.Resources.ShapePSTD;
                    lbl_ShapeName.Text = "Pipes";
                    NotificationManager.OutputPrompt("Shape Type Selected: PSTD (Pipes)");
                    break;
                case "PXS":
                    parseShapeFirstTime(SteelData.pxs);
                    pb_Shapes.Image = global::MileRix.Properties.Resources.ShapePXS;
                    lbl_ShapeName.Text = "Pipes";
                    NotificationManager.OutputPrompt("Shape Type Selected: PXS (Pipes)");
                    break;
                case "PXXS":
                    parseShapeFirstTime(SteelData.pxxs);
                    pb_Shapes.Image = global::MileRix.Properties.Resources.ShapePXXS;
                    lbl_ShapeName.Text = "Pipes";
                    NotificationManager.OutputPrompt("Shape Type Selected: PXXS (Pipes)");
                    break;
                case "HSSS":
                    parseShapeFirstTime(SteelData.hsss);
                    pb_Shapes.Image = global::MileRix.Properties.Resources.ShapeHSSS;
                    lbl_ShapeName.Text = "Hollow Structural Sections";
                    NotificationManager.OutputPrompt("Shape Type Selected: HSSS (Hollow Structural Sections)");
                    break;
                case "HSSR":
                    parseShapeFirstTime(SteelData.hssr);
                    pb_Shapes.Image = global::MileRix.Properties.Resources.ShapeHSSR;
                    lbl_ShapeName.Text = "Hollow Structural Sections";
                    NotificationManager.OutputPrompt("Shape Type Selected: HSSR (Hollow Structural Sections)");
                    break;
                // An unrecognised text disables the later lists and clears the picture; no parse
                // runs, so firstSelectionCollection stays empty and the size list shows nothing.
                default:
                    name_Combobox.Enabled = false;
                    comboBox3.Enabled = false;
                    comboBox4.Enabled = false;
                    lbl_ShapeName.Text = "";
                    pb_Shapes.Image = null;
                    chkbox_DoubleAngle.Visible = false;
                    chkbox_DoubleAngle.CheckState = CheckState.Unchecked;
                    break;
            }

            // Sizes are sorted by numeric value rather than as text, so 8 comes before 10;
            // SortStrings needs distinct tokens, which the Contains check in parseShapeFirstTime
            // provides.
            SteelData.firstSelectionCollection = SortStrings(SteelData.firstSelectionCollection).ToList();

            //This adds the firstSelectionCollection to the second combobox.
            foreach (string stringValue in SteelData.firstSelectionCollection)
            {
                name_Combobox.Items.Add(stringValue);
            }
            NotificationManager.OutputPrompt("Select the size of your selected shape.");
        }

        /// <summary>
        /// This method reads one of the multiple steel data lists depending on the shape the user selected.
        /// It then adds the second portion of the name of the shape to the firstSelectionCollection which will be used to show the names of the different shapes in the second combobox.
        /// </summary>
        private void parseShapeFirstTime(List<SteelShape> shapesToParse)
        {
            // Both shared collections are rebuilt for the new type; selectionCollection then holds
            // the shapes that the later passes search.
            SteelData.selectionCollection.Clear();
            SteelData.selectionCollectionAlt.Clear();
            foreach (SteelShape shape in shapesToParse)
            {
                // At each position Split tries the delimiters in array order, so tokens listed
                // before their prefixes (WT before W, XXS before XS) win; W44X335 gives {"", "44",
                // "335"}, L8X8X1-1/8 gives {"", "8", "8", "1-1/8"} and Pipe12STD gives {"", "12",
                // ""}.
                string[] subName = shape.Name.Split(delimiterChars, StringSplitOptions.None);
                int i = 0;
                foreach (string letter in subName)
                {
                    // Index 1 is the first size token, because the leading type prefix leaves an
                    // empty string at index 0; a name that splits into a single part is skipped
                    // and never joins selectionCollection.
                    if (i == 1)
                    {
                        if (!SteelData.firstSelectionCollection.Contains(letter))
                        {
                            SteelData.firstSelectionCollection.Add(letter);
                        }
                        // Every shape that has a size token is added, so selectionCollection ends
                        // up holding the whole type, not one size.
                        SteelData.selectionCollection.Add(shape);
                        break;
                    }
                    i++;
                }
            }
        }

        /// <summary>
        /// This method gives the correct shapes information needed for the second portion of the name of the shape. It adds the third portion of the name to the next collection of data that
        /// is used to show the different options for the third section of the name available in the third combobox.
        /// </summary>
        private bool parseShapeSecondTime(List<SteelShape> shapesToParse)
        {
            // The shapes are copied first because the loop below may add to selectionCollection,
            // which is the list passed in, and changing a List<T> while enumerating it throws
            // InvalidOperationException.
            List<SteelShape> shapeHolder = new List<SteelShape>(shapesToParse.Count);
            shapesToParse.ForEach((shape) => {
                shapeHolder.Add(shape);
            });

            // A true result tells the caller that the chosen size already completes the name, so
            // the caller looks the shape up instead of filling the third list; the value comes
            // from the last matching shape examined.
            bool nextBoxNecessary = false;
            foreach (SteelShape shape in shapeHolder)
            {
                string[] subName = shape.Name.Split(delimiterChars, StringSplitOptions.None);
                foreach (string letter in subName)
                {
                    // The test reads subName directly rather than letter, so it has the same
                    // outcome on every pass of the inner loop; the Contains checks below keep
                    // these repeats from adding duplicates.
                    if (subName[1] == SteelData.combinedSelection.secondBox)
                    {
                        // In a pipe name the weight is matched as a delimiter rather than kept as
                        // a token, so the name ends after the size and a pipe match needs no
                        // further list.
                        if (shape.Name.Contains("Pipe"))
                        {
                            nextBoxNecessary = true;
                        }
                        else
                        {
                            // subName[2] is the second numeric part, such as 335 for W44X335, and
                            // becomes an option in the third list.
                            if (!SteelData.secondSelectionCollection.Contains(subName[2]))
                            {
                                SteelData.secondSelectionCollection.Add(subName[2]);
                            }
                            if (!SteelData.selectionCollection.Contains(shape))
                            {
                                SteelData.selectionCollection.Add(shape);
                            }
                            nextBoxNecessary = false;
                        }
                    }
                }
            }

            return nextBoxNecessary;
        }

        /// <summary>
        /// This method gives the correct shapes information needed for the third portion of the name of the shape. It adds the fourth portion of the name to the next collection of data that
        /// is used to show the different options for the fourth section of the name available in the fourth combobox.
        /// </summary>
        private bool parseShapeThirdTime(List<SteelShape> shapesToParse)
        {
            // Copied for the same reason as in parseShapeSecondTime: the loop may add to
            // selectionCollection while walking it.
            List<SteelShape> shapeHolder = new List<SteelShape>(shapesToParse.Count);
            shapesToParse.ForEach((shape) => {
                shapeHolder.Add(shape);
            });

            bool nextBoxNecessary = false;
            foreach (SteelShape shape in shapeHolder)
            {
                string[] subName = shape.Name.Split(delimiterChars, StringSplitOptions.None);
                if (subName.Count() >= 2)
                {
                    // A shape matches only when both earlier tokens agree, because the same third
                    // token can occur under different sizes.
                    if (subName[2] == SteelData.combinedSelection.thirdBox && subName[1] == SteelData.combinedSelection.secondBox)
                    {
                        // Fewer than four parts means the name ends at the third token, as with
                        // W44X335, so true is returned and no fourth list is needed.
                        if (subName.Length < 4)
                        {
                            nextBoxNecessary = true;
                        }
                        else
                        {
                            // subName[3] is the last part of a four-part name; for L8X8X1-1/8 it
                            // is 1-1/8.
                            if (!SteelData.thirdSelectionCollection.Contains(subName[3]))
                            {
                                SteelData.thirdSelectionCollection.Add(subName[3]);
                            }
                            if (!SteelData.selectionCollection.Contains(shape))
                            {
                                SteelData.selectionCollection.Add(shape);
                            }
                            nextBoxNecessary = false;
                        }
                    }
                }
            }

            return nextBoxNecessary;
        }

        /// <summary>
        /// Final pass after a fourth token is chosen: it adds shapes whose three size tokens all
        /// match the stored choices, and it returns nothing because no list follows.
        /// </summary>
        private void parseShapeFourthTime(List<SteelShape> shapesToParse)
        {
            List<SteelShape> shapeHolder = new List<SteelShape>(shapesToParse.Count);
            shapesToParse.ForEach((shape) => {
                shapeHolder.Add(shape);
            });

            foreach (SteelShape shape in shapeHolder)
            {
                string[] subName = shape.Name.Split(delimiterChars, StringSplitOptions.None);
                // subName[3] is evaluated first, so every shape in the list must split into at
                // least four parts or the lookup throws IndexOutOfRangeException.
                if (subName[3] == SteelData.combinedSelection.fourthBox && subName[2] == SteelData.combinedSelection.thirdBox && subName[1] == SteelData.combinedSelection.secondBox && !SteelData.selectionCollection.Contains(shape))
                {
                    SteelData.selectionCollection.Add(shape);
                }
            }
        }

        /// <summary>
        /// Pads every run of digits in the string with leading zeros to a width of ten characters.
        /// </summary>
        private object PadNumbers(string input)
        {
            // Zero-padding makes digit runs compare by value under plain string ordering: W8X10
            // becomes W0000000008X0000000010, which sorts before W0000000010X…; runs longer than
            // ten digits are left unchanged.
            return Regex.Replace(input, "[0-9]+", match => match.Value.PadLeft(10, '0'));
        }

        /// <summary>
        /// This method organizes the collection passed in ascendingly.
        /// </summary>
        private IEnumerable<string> SortStrings(List<string> collection)
        {
            // Each token is mapped to its numeric value and the keys are then ordered by that
            // value; Dictionary.Add throws on a repeated token, so callers must pass distinct
            // strings.
            Dictionary<string, double> StringsToReOrder = new Dictionary<string, double>();
            foreach (string dimension in collection)
            {
                double wholeNumer = 0;
                double fraction = 0;
                double sum = 0;
                // A fraction is numerator/denominator with an optional whole part before a hyphen:
                // 1-1/8 gives 1 + 1/8 = 1.125, and 5/8 gives 0.625.
                if (dimension.Contains('/'))
                {
                    if (dimension.Contains('-'))
                    {
                        wholeNumer = Convert.ToDouble(dimension.Split('-')[0]);
                        fraction = Convert.ToDouble(dimension.Split('-')[1].Split('/')[0]) / Convert.ToDouble(dimension.Split('-')[1].Split('/')[1]);
                    }
                    else
                    {
                        fraction = Convert.ToDouble(dimension.Split('/')[0]) / Convert.ToDouble(dimension.Split('/')[1]);
                    }
                }
                else if (dimension.Contains('.'))
                {
                    // The digits after the point are divided by 10 raised to their count, so 167.5
                    // gives 167 + 5/10 and 0.500 gives 0 + 500/1000 = 0.5; trailing zeros
                    // therefore leave the value unchanged.
                    int holdRemainLength = ((dimension.Split('.'))[1].Length);
                    double divisor = 1;
                    for (int i = 1; i <= holdRemainLength; i++)
                    {
                        divisor = divisor * 10;
                    }
                    wholeNumer = Convert.ToDouble(dimension.Split('.')[0]);
                    fraction = Convert.ToDouble(dimension.Split('.')[1]) / divisor;
                }
                else
                {
                    wholeNumer = Convert.ToDouble(dimension);
                }
                sum = wholeNumer + fraction;
                StringsToReOrder.Add(dimension, sum);
            }
            // The query is deferred; callers turn it into a list straight away with ToList.
            IEnumerable<string> sortedSelectionCollection = from pair in StringsToReOrder orderby pair.Value select pair.Key;
            return sortedSelectionCollection;
        }

        /// <summary>
        /// This method is called when a new AISC table is loaded by the user.
        /// </summary>
        private void loadAISCTableToolStripMenuItem_Click(object sender, EventArgs e)
        {
            Stream myStream = null;
            OpenFileDialog openFileDialog1 = new OpenFileDialog();
            openFileDialog1.Filter = "New AISC Tables(*.xlsx)|*.xlsx";
            openFileDialog1.Title = "Select a File Containing the AISC Tables";

            if (openFileDialog1.ShowDialog() == System.Windows.Forms.DialogResult.OK)
            {
                try
                {
                    // OpenFile opens the picked file for reading, and the using block below
                    // disposes the stream when loading finishes.
                    if ((myStream = openFileDialog1.OpenFile()) != null)
                    {
                        // The fields now point at the picked file; SafeFileName holds only the
                        // name, so the folder is taken from the full FileName.
                        loadedfilename = openFileDialog1.SafeFileName;
                        loadedfoldername = System.IO.Path.GetDirectoryName(openFileDialog1.FileName);
                        loadedfileextension = Path.GetExtension(loadedfilename);
                        using (myStream)
                        {
                            // A zip must hold exactly one entry; that entry is extracted next to
                            // the zip unless a file with its name already exists there, and its
                            // name and extension then replace the zip's for the reader choice
                            // below.
                            if (loadedfileextension == ".zip")
                            {
                                using (ZipArchive archive = ZipFile.Open(openFileDialog1.FileName, ZipArchiveMode.Read))
                                {
                                    foreach (ZipArchiveEntry entry in archive.Entries)
                                    {
                                        if (archive.Entries.Count == 1)
                                        {
                                            // if file does not already exist, extract file
                                            if (!File.Exists(Path.Combine(loadedfoldername, entry.Name)))
                                            {
                                                archive.ExtractToDirectory(loadedfoldername);
                                            }

                                            // assumes extracted file is the only file
                                            loadedfilename = entry.Name;
                                            loadedfileextension = Path.GetExtension(loadedfilename);
                                        }
                                        else
                                        {
                                            // With several entries this message appears once per
                                            // entry and the extension stays .zip, so no reader
                                            // runs.
                                            MessageBox.Show("There are too many files in this ZIP.");
                                        }
                                    }
                                }
                            }
                            // The extension decides the reader: .xlsx goes to the spreadsheet
                            // reader, .txt and .stbl go to the delimited reader, and any other
                            // extension loads nothing; the lists already shown are rebuilt only
                            // when a type is next selected.
                            switch (loadedfileextension)
                            {
                                case ".xlsx":
                                    SteelData.ReadXLSXFile(loadedfoldername + "/" + loadedfilename, 1);
                                    break;
                                case ".txt":
                                case ".stbl":
                                    SteelData.ReadDelimitedFile(loadedfoldername + "/" + loadedfilename);
                                    break;
                            }
                        }
                    }
                }
                catch (Exception ex)
                {
                    // Any failure while opening, extracting or reading is reported with the full
                    // exception text, and the form stays open.
                    MessageBox.Show("Error: Could not load selected file. " + ex);
                }
            }
        }

        /// <summary>
        /// This method is called when the second combobox's value changes.
        /// </summary>
        private void firstNumber_SelectedIndexChanged(object sender, EventArgs e)
        {
            // A new size makes the third and fourth choices invalid, so their lists, collections
            // and stored tokens are reset before parsing.
            comboBox3.Items.Clear();
            comboBox4.Items.Clear();
            comboBox3.Enabled = false;
            comboBox4.Enabled = false;
            SteelData.secondSelectionCollection.Clear();
            SteelData.thirdSelectionCollection.Clear();
            SteelData.combinedSelection.thirdBox = null;
            SteelData.combinedSelection.fourthBox = null;

            ComboBox cb = (ComboBox)sender;
            // The size must be stored before parseShapeSecondTime runs, because that method
            // matches against combinedSelection.secondBox.
            SteelData.combinedSelection.secondBox = cb.Text;

            // True means the name is already complete, as for pipes; every shape whose name equals
            // the rebuilt combinedName is assigned in turn, so the last match becomes the
            // selection.
            if (parseShapeSecondTime(SteelData.selectionCollection) == true)
            {
                foreach (SteelShape shape in SteelData.selectionCollection)
                {
                    if (combinedName() == shape.Name)
                    {
                        SteelData.shapeSelection = shape;
                        NotificationManager.OutputPrompt("Place your Shape: " + shape.Name);
                    }
                }
            }
            else
            {
                // Otherwise the second numeric parts are sorted by value and offered in the third
                // list.
                SteelData.secondSelectionCollection = SortStrings(SteelData.secondSelectionCollection).ToList();
                foreach (string stringValue in SteelData.secondSelectionCollection)
                {
                    comboBox3.Items.Add(stringValue);
                }
                comboBox3.Enabled = true;
                NotificationManager.OutputPrompt("Select the size of your selected shape.");
            }
        }

        /// <summary>
        /// This method is called when the third combobox's value changes.
        /// </summary>
        private void comboBox3_SelectedIndexChanged(object sender, EventArgs e)
        {
            // A new third choice makes the fourth one invalid, so only the fourth list and its
            // state are reset.
            comboBox4.Items.Clear();
            SteelData.thirdSelectionCollection.Clear();
            SteelData.combinedSelection.fourthBox = null;
            comboBox4.Enabled = false;

            ComboBox cb = (ComboBox)sender;
            // Stored before parsing, because parseShapeThirdTime compares against it.
            SteelData.combinedSelection.thirdBox = cb.Text;
            // True means the name ends after the third part, as for W44X335, so the shape is
            // looked up directly.
            if (parseShapeThirdTime(SteelData.selectionCollection) == true)
            {
                foreach (SteelShape shape in SteelData.selectionCollection)
                {
                    if (combinedName() == shape.Name)
                    {
                        SteelData.shapeSelection = shape;
                        NotificationManager.OutputPrompt("Place your Shape: " + shape.Name);
                    }
                }
            }
            else
            {
                SteelData.thirdSelectionCollection = SortStrings(SteelData.thirdSelectionCollection).ToList();
                foreach (string stringValue in SteelData.thirdSelectionCollection)
                {
                    comboBox4.Items.Add(stringValue);
                }
                comboBox4.Enabled = true;
                NotificationManager.OutputPrompt("Select the size of your selected shape.");
            }
        }

        /// <summary>
        /// This returns a string name of the selected shape from the drop-down fields.
        /// </summary>
        public string combinedName()
        {
            // Rebuilds the designation from the stored tokens so it can be compared with
            // SteelShape.Name; the type code decides the prefix, and for pipes tempString holds
            // the weight suffix.
            string combinedString = "";
            string tempString = "";
            //This switch statement assigns the firstBox string a value depending upon what value from the first combobox was selected.
            switch (SteelData.combinedSelection.firstBox)
            {
                case "W":
                    combinedString = "W";
                    break;
                case "WT":
                    combinedString = "WT";
                    break;
                case "MT":
                    combinedString = "MT";
                    break;
                case "C":
                    combinedString = "C";
                    break;
                case "MC":
                    combinedString = "MC";
                    break;
                case "ST":
                    combinedString = "ST";
                    break;
                case "S":
                    combinedString = "S";
                    break;
                case "HP":
                    combinedString = "HP";
                    break;
                case "M":
                    combinedString = "M";
                    break;
                case "L":
                    combinedString = "L";
                    break;
                case "PSTD":
                    combinedString = "Pipe";
                    tempString = "STD";
                    break;
                case "PXS":
                    combinedString = "Pipe";
                    tempString = "XS";
                    break;
                case "PXXS":
                    combinedString = "Pipe";
                    tempString = "XXS";
                    break;
                case "HSSS":
                    combinedString = "HSS";
                    break;
                case "HSSR":
                    combinedString = "HSS";
                    break;
                default:
                    break;
            }

            // A stored fourth token means a four-part name: L, 8, 8 and 1-1/8 rebuild as
            // L8X8X1-1/8.
            if (SteelData.combinedSelection.fourthBox != null)
            {
                return combinedString + SteelData.combinedSelection.secondBox + "X" + SteelData.combinedSelection.thirdBox + "X" + SteelData.combinedSelection.fourthBox;
            }

            // Pipes put the weight after the size with no X: PSTD with size 12 gives Pipe12STD.
            if ((SteelData.combinedSelection.firstBox == "PSTD") || (SteelData.combinedSelection.firstBox == "PXS") || (SteelData.combinedSelection.firstBox == "PXXS"))
            {
                return combinedString + SteelData.combinedSelection.secondBox + tempString;
            }

            // All other names join two sizes with X: W, 44 and 335 give W44X335; while thirdBox is
            // null the result ends in X and matches no shape.
            return combinedString + SteelData.combinedSelection.secondBox + "X" + SteelData.combinedSelection.thirdBox;
        }

        /// <summary>
        /// This method is called when the fourth combobox's value changes.
        /// </summary>
        private void comboBox4_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Nothing is reset here because no list follows the fourth one.
            ComboBox cb = (ComboBox)sender;
            SteelData.combinedSelection.fourthBox = cb.Text;
            // Shapes matching all three size tokens are gathered, and the one equal to the rebuilt
            // four-part name becomes SteelData.shapeSelection.
            parseShapeFourthTime(SteelData.selectionCollection);
            foreach (SteelShape shape in SteelData.selectionCollection)
            {
                if (combinedName() == shape.Name)
                {
                    SteelData.shapeSelection = shape;
                    NotificationManager.OutputPrompt("Place your Shape: " + shape.Name);
                }
            }
        }

        /// <summary>
        /// This method is called when the help menu item is clicked and opens the AISC detailing site.
        /// </summary>
        private void aISCToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Opens the help page through the shell, so it appears in the default browser.
            System.Diagnostics.Process.Start("http://steeldetail.aisc.org/");
        }

        /// <summary>
        /// This method is called when the close button is pressed on the dialog.
        /// </summary>
        private void ShapeSelectionForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Restores the normal pointer when the dialog starts to close.
            Cursor.Current = Cursors.Default;
        }

        /// <summary>
        /// This method is called when the dialog is closed and removes all forms off the userform.
        /// </summary>
        private void ShapeSelectionForm_FormClosed(object sender, FormClosedEventArgs e)
        {
            // Closing returns the platform to its default command, then empties the lists and both
            // shared point lists so a reopened dialog starts empty, and sets the selected shape's
            // name to an empty string.
            Utilities.ComApp.CommandState.StartDefaultCommand();
            type_Combobox.Items.Clear();
            name_Combobox.Items.Clear();
            comboBox3.Items.Clear();
            comboBox4.Items.Clear();
            DrawShape.points.Clear();
            SteelData.pointsToDraw.Clear();
            SteelData.shapeSelection.Name = "";
        }

        /// <summary>
        /// This method is called whenever the double angle checkbox changes. It sets the ellDouble variable to match the checkbox's state.
        /// </summary>
        private void chkbox_DoubleAngle_CheckedChanged(object sender, EventArgs e)
        {
            // SteelData.ellDouble follows the box; it drops back to false whenever picking a type
            // unchecks the box.
            if (chkbox_DoubleAngle.CheckState == CheckState.Checked)
            {
                SteelData.ellDouble = true;
            }
            else
            {
                SteelData.ellDouble = false;
            }
        }
    }
}
