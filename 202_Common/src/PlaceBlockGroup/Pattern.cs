namespace PlaceBlockGroup
{
    using System;
    using System.IO;
    using System.Windows.Forms;
    using System.Xml.Serialization;
    using Common;
    using OpenFileDialog = System.Windows.Forms.OpenFileDialog;

    /// <summary>
    ///     This class is a pattern that holds info about the placement of the pavement marking
    /// </summary>
    /// <seealso cref="System.Object" />
    [Serializable]
    [XmlRoot("Pattern")]
    public class Pattern
    {
        /// <summary>
        /// upstream block
        /// </summary>
        /// <value>
        /// The upstream block.
        /// </value>
        public Block UpstreamBlock { get; set; }

        /// <summary>
        /// gets a value indicating whether this <see cref="Pattern"/> is upstream checked.
        /// </summary>
        /// <value><c>true</c> if upstream checked; otherwise, <c>false</c>.</value>
        public bool UpstreamChecked { get; set; }

        /// <summary>
        /// gets or sets the upstream offset.
        /// </summary>
        /// <value>The upstream offset.</value>
        public double UpstreamOffset { get; set; }

        /// <summary>
        /// gets or sets the upstream spacing.
        /// </summary>
        /// <value>The upstream spacing.</value>
        public double UpstreamSpacing { get; set; }

        /// <summary>
        /// gets or sets the upstream placement.
        /// </summary>
        /// <value>The upstream placement.</value>
        public string UpstreamPlacement { get; set; }

        /// <summary>
        /// gets or sets the upstream cell library.
        /// </summary>
        /// <value>The upstream cell library.</value>
        public string UpstreamCellLibrary { get; set; }

        /// <summary> Gets or sets the upstream block library. </summary>
        /// <value> The upstream block library. </value>
        public string UpstreamBlockLibrary { get; set; }

        /// <summary> Gets or sets the center block. </summary>
        /// <value> The center block. </value>
        public Block CenterBlock { get; set; }

        /// <summary>
        /// gets or sets the center offset.
        /// </summary>
        /// <value>The center offset.</value>
        public double CenterOffset { get; set; }

        /// <summary>
        /// gets or sets the center cell library.
        /// </summary>
        /// <value>The center cell library.</value>
        public string CenterCellLibrary { get; set; }

        /// <summary>
        /// gets or sets the center block library.
        /// </summary>
        /// <value>The center block library.</value>
        public string CenterBlockLibrary { get; set; }

        /// <summary> Gets or sets the downstream block. </summary>
        /// <value> The downstream block. </value>
        public Block DownstreamBlock { get; set; }

        /// <summary>
        /// gets a value indicating whether this <see cref="Pattern"/> is downstream checked.
        /// </summary>
        /// <value><c>true</c> if downstream checked; otherwise, <c>false</c>.</value>
        public bool DownstreamChecked { get; set; }

        /// <summary>
        /// gets or sets the downstream offset.
        /// </summary>
        /// <value>The downstream offset.</value>
        public double DownstreamOffset { get; set; }

        /// <summary>
        /// gets or sets the downstream spacing.
        /// </summary>
        /// <value>The downstream spacing.</value>
        public double DownstreamSpacing { get; set; }

        /// <summary>
        /// gets or sets the downstream placement.
        /// </summary>
        /// <value>The downstream placement.</value>
        public string DownstreamPlacement { get; set; }

        /// <summary>
        /// gets or sets the downstream cell library.
        /// </summary>
        /// <value>The downstream cell library.</value>
        public string DownstreamCellLibrary { get; set; }

        /// <summary> Gets or sets the downstream block library. </summary>
        /// <value> The downstream block library. </value>
        public string DownstreamBlockLibrary { get; set; }

        /// <summary> Gets or sets the name of the custom center. </summary>
        /// <value> The name of the custom center. </value>
        public string CustomCenterCellName { get; set; }

        /// <summary> Gets or sets the custom center block. </summary>
        /// <value> The custom center block. </value>
        public Block CustomCenterBlock { get; set; }
        /// <summary>
        /// Pay item number, description and unit of measure for the custom center cell; saved and
        /// loaded with the rest of the pattern.
        /// </summary>
        public string CustomCenterCellPayItemNum { get; set; }
        public string  CustomCenterCellPayItemDesc { get; set; }
        public string CustomCenterCellUOM { get; set; }

        /// <summary> Gets or sets the custom center offset. </summary>
        /// <value> The custom center offset. </value>
        public double CustomCenterCellOffset { get; set; }

        /// <summary> Gets or sets the custom center block library. </summary>
        /// <value> The custom center block library. </value>
        public string CustomCenterCellLibrary { get; set; }

        /// <summary> Gets or sets the custom center block library path. </summary>
        /// <value> The custom center block library path. </value>
        public string CustomCenterCellLibraryPath { get; set; }

        /// <summary> Gets or sets the name of the custom down stream cell. </summary>
        /// <value> The name of the custom down stream cell. </value>
        public string CustomDownStreamCellName { get; set; }
        /// <summary>
        /// Pay item number, description and unit of measure for the custom downstream cell.
        /// </summary>
        public string CustomDownStreamCellPayItemNum { get; set; }
        public string CustomDownStreamCellPayItemDesc { get; set; }
        public string CustomDownStreamCellUOM { get; set; }

        /// <summary> Gets or sets the custom down stream cell offset. </summary>
        /// <value> The custom down stream cell offset. </value>
        public double CustomDownStreamCellOffset { get; set; }
        /// <summary> Gets or sets the custom down stream cell spacing. </summary>
        /// <value> The custom down stream cell spacing. </value>
        public double CustomDownStreamCellSpacing { get; set; }
        /// <summary> Gets or sets the custom downstream cell library. </summary>
        /// <value> The custom downstream cell library. </value>
        public string CustomDownstreamCellLibrary { get; set; }

        /// <summary> Gets or sets the custom downstream cell library path. </summary>
        /// <value> The custom downstream cell library path. </value>
        public string CustomDownstreamCellLibraryPath { get; set; }

        /// <summary> Gets or sets the name of the custom up stream cell. </summary>
        /// <value> The name of the custom up stream cell. </value>
        public string CustomUpStreamCellName { get; set; }
        /// <summary>
        /// Pay item number, description and unit of measure for the custom upstream cell.
        /// </summary>
        public string CustomUpStreamCellPayItemNum { get; set; }
        public string CustomUpStreamCellPayItemDesc { get; set; }
        public string CustomUpStreamCellUOM { get; set; }

        /// <summary> Gets or sets the custom up stream cell offset. </summary>
        /// <value> The custom up stream cell offset. </value>
        public double CustomUpStreamCellOffset { get; set; }
        /// <summary> Gets or sets the custom up stream cell spacing. </summary>
        /// <value> The custom up stream cell spacing. </value>
        public double CustomUpStreamCellSpacing { get; set; }
        /// <summary> Gets or sets the custom upstream cell library. </summary>
        /// <value> The custom upstream cell library. </value>
        public string CustomUpstreamCellLibrary { get; set; }

        /// <summary> Gets or sets the custom upstream cell library path. </summary>
        /// <value> The custom upstream cell library path. </value>
        public string CustomUpstreamCellLibraryPath { get; set; }

        /// <summary>Saves this PAVEMENT MARKING PATTERN.</summary>
        /// <returns>True if saved and false otherwise.</returns>
        [System.Diagnostics.CodeAnalysis.SuppressMessage(
            "Microsoft.Design", 
            "CA1031:DoNotCatchGeneralExceptionTypes", 
            Justification = "need to catch all")]
        public bool Save()
        {
            // Stays false when the dialog is cancelled or when writing fails, so both cases give
            // the same result to the caller.
            bool ok = false;
            try
            {
                SaveFileDialog sfd = new SaveFileDialog();
                sfd.Filter = "xml files (*.xml)|*.xml";
                sfd.RestoreDirectory = true;
                if (sfd.ShowDialog() == DialogResult.OK)
                {
                    // The writer is disposed before returning, which flushes the XML to disk; a
                    // file already at that path is overwritten.
                    using (StreamWriter fs = new StreamWriter(sfd.FileName))
                    {
                        // XmlSerializer writes only public read/write properties, so any new field
                        // that must survive a save needs a public getter and setter here.
                        XmlSerializer serializer = new XmlSerializer(typeof(Pattern));
                        // If serialization throws after the file was created, the catch logs it
                        // and the partly written file is left on disk.
                        serializer.Serialize(fs, this);
                    }

                    return true;
                }
            }
            catch (Exception ex)
            {
                // Any error is logged and swallowed; the caller only sees false.
                LogUtility.LogEx(ex);
                System.Diagnostics.Debug.WriteLine(ex);
            }

            return ok;
        }

        /// <summary>
        ///     This opens a xml file which contains the pavement marking
        /// </summary>
        /// <returns>it will return the pattern.</returns>
        [System.Diagnostics.CodeAnalysis.SuppressMessage(
            "Microsoft.Design", 
            "CA1031:DoNotCatchGeneralExceptionTypes", 
            Justification = "need to handle all")]
        public static Pattern Open()
        {
            try
            {
                // No filter is set, so any file type can be picked; a file that is not a Pattern
                // XML fails in Deserialize and is logged below.
                OpenFileDialog ofd = new OpenFileDialog();
                
                if (ofd.ShowDialog() == DialogResult.OK)
                {
                    FileInfo import = new FileInfo(ofd.FileName);
                    // The dialog normally checks that the file exists; this check covers a file
                    // removed between choosing and reading.
                    if (import.Exists)
                    {
                        using (TextReader fs = new StreamReader(ofd.FileName))
                        {
                            XmlSerializer serializer = new XmlSerializer(typeof(Pattern));
                            // Properties absent from the XML keep their default values, so files
                            // saved before a property existed still load.
                            return (Pattern)serializer.Deserialize(fs);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                LogUtility.LogEx(ex);
                System.Diagnostics.Debug.WriteLine(ex);
            }

            // Null means cancelled, file missing or unreadable XML; callers must check for null
            // before using the pattern.
            return null;
        }
    }
}
