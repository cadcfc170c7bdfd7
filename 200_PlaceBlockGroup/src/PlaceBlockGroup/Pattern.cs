/*
 * Holds the upstream, center and downstream block settings of a block group and stores them in XML
 * files the user chooses. Save and Open each show a file dialog and run XmlSerializer on the whole
 * object, so every public read/write property becomes an element and a parameterless constructor
 * must stay available. Both log any exception through LogUtility and report failure through their
 * return value instead of throwing.
 */
using System;
using System.IO;
using System.Windows.Forms;
using System.Xml.Serialization;

namespace PlaceBlockGroup
{
    [Serializable]
    [XmlRoot("Pattern")]
    public class Pattern
    {
        public Common.Block UpstreamBlock { get; set; }

        public bool UpstreamChecked { get; set; }

        public double UpstreamOffset { get; set; }

        public double UpstreamSpacing { get; set; }

        public string UpstreamPlacement { get; set; }

        public Common.Block CenterBlock { get; set; }

        public double CenterOffset { get; set; }

        public Common.Block DownstreamBlock { get; set; }

        public bool DownstreamChecked { get; set; }

        public double DownstreamOffset { get; set; }

        public double DownstreamSpacing { get; set; }

        public string DownstreamPlacement { get; set; }

        /// <summary>
        /// Returns true only after the user confirms a file and serialization completes; cancelling
        /// or any exception returns false, and an existing file is overwritten.
        /// </summary>
        public bool Save()
        {
            bool save = false;
            try
            {
                SaveFileDialog choofdlog = new SaveFileDialog()
                {
                    Filter = "xml files (*.xml)|*.xml",
                    RestoreDirectory = true
                };
                if (choofdlog.ShowDialog() == DialogResult.OK)
                {
                    using (StreamWriter tw = new StreamWriter(choofdlog.FileName))
                    {
                        XmlSerializer s = new XmlSerializer(typeof(Pattern));
                        s.Serialize(tw, this);
                    }
                    return true;
                }
            }
            catch (Exception exception)
            {
                Common.LogUtility.LogEx(exception);
            }
            return save;
        }

        /// <summary>
        /// Returns the deserialized pattern, or null when the dialog is cancelled, the file is gone
        /// or reading fails, so callers must check for null.
        /// </summary>
        public static Pattern Open()
        {
            try
            {
                OpenFileDialog choofdlog = new OpenFileDialog();
                if (choofdlog.ShowDialog() == DialogResult.OK)
                {
                    FileInfo fi = new FileInfo(choofdlog.FileName);
                    if (fi.Exists)
                    {
                        using (TextReader tr = new StreamReader(choofdlog.FileName))
                        {
                            XmlSerializer s = new XmlSerializer(typeof(Pattern));
                            return (Pattern)s.Deserialize(tr);
                        }
                    }
                }
            }
            catch (Exception exception)
            {
                Common.LogUtility.LogEx(exception);
            }
            return null;
        }
    }
}
