/*
 * Holds the block choice, offset, spacing and placement for the upstream, center and downstream
 * positions of a block group. These settings round-trip to XML files chosen by the user. Save
 * serializes the whole object through a save dialog, and the static Open builds a new Pattern from
 * a file picked in an open dialog. Errors in either are logged and reported as false or null
 * rather than thrown.
 */
using Common;
using System;
using System.IO;
using System.Xml.Serialization;

namespace PlaceBlockGroupCore
{
    /// <summary>
    /// XmlSerializer writes every public read/write property, so Block must itself be
    /// XML-serializable for Save and Open to work.
    /// </summary>
    [Serializable()]
    [XmlRoot("Pattern")]
    public class Pattern
    {
        public Block UpstreamBlock { get; set; }
        public bool UpstreamChecked { get; set; }

        public double UpstreamOffset { get; set; }
        public double UpstreamSpacing { get; set; }
        public string UpstreamPlacement { get; set; }

        public Block CenterBlock { get; set; }
        public double CenterOffset { get; set; }

        public Block DownstreamBlock { get; set; }
        public bool DownstreamChecked { get; set; }

        public double DownstreamOffset { get; set; }
        public double DownstreamSpacing { get; set; }
        public string DownstreamPlacement { get; set; }

        /// <summary>
        /// Returns true only when the user confirms the dialog and serialization finishes. A cancel
        /// returns false, and so does any exception, after it is logged.
        /// </summary>
        public bool Save()
        {
            bool result = false;
            try
            {
                Microsoft.Win32.SaveFileDialog sfd = new Microsoft.Win32.SaveFileDialog();
                sfd.Filter = "xml files (*.xml)|*.xml";
                sfd.RestoreDirectory = true;

                if (sfd.ShowDialog() == true)
                {
                    // StreamWriter overwrites any existing file at the chosen path.
                    using (StreamWriter sw = new StreamWriter(sfd.FileName))
                    {
                        System.Xml.Serialization.XmlSerializer xs = new System.Xml.Serialization.XmlSerializer(typeof(Pattern));
                        xs.Serialize(sw, this);
                    }
                    return true;
                }
            }
            catch (Exception ex)
            {
                LogUtility.LogEx(ex);
            }

            return result;
        }

        /// <summary>
        /// The open dialog has no filter, so any file can be picked. A cancel, a missing file or a
        /// deserialization error such as malformed XML all give null.
        /// </summary>
        public static Pattern Open()
        {
            try
            {
                Microsoft.Win32.OpenFileDialog ofd = new Microsoft.Win32.OpenFileDialog();

                if (ofd.ShowDialog() == true)
                {
                    System.IO.FileInfo fi = new System.IO.FileInfo(ofd.FileName);
                    if (fi.Exists)
                    {
                        using (System.IO.TextReader tr = new System.IO.StreamReader(ofd.FileName))
                        {
                            System.Xml.Serialization.XmlSerializer xs = new System.Xml.Serialization.XmlSerializer(typeof(Pattern));
                            return (Pattern)xs.Deserialize(tr);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                LogUtility.LogEx(ex);
            }
            return null;
        }
    }
}
