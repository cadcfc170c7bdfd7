/*
 * Saves and restores three path strings as XML in a per-user file. The file sits under
 * ApplicationData\<company>\<product>\<version>\<product>.config, so each application version
 * reads and writes its own copy. SaveSettings serializes this instance. LoadSettings deserializes
 * a temporary instance and copies its values into this one, because XmlSerializer always builds a
 * new object. Both methods catch every exception and report only success or failure as a bool.
 */
using System;
using System.IO;
using System.Windows.Forms;
using System.Xml.Serialization;

namespace DordaDor
{
    public class AppSettings
    {
        public string CellDirectoryPath { get; set; }
        public string BlockDirectoryPath { get; set; }
        public string MicroStationExecutablePath { get; set; }

        public bool SaveSettings()
        {
            StreamWriter sw = StreamWriter.Null;
            XmlSerializer sr = null;
            try
            {
                sr = new XmlSerializer(typeof(AppSettings));
                // The version is part of the folder, so a new version finds no saved file, and
                // LoadSettings returns false.
                string targetDir = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + @"\" + Application.CompanyName + @"\" + Application.ProductName + @"\" + Application.ProductVersion;
                if(!Directory.Exists(targetDir))
                {
                    Directory.CreateDirectory(targetDir);
                }

                // Passing false overwrites any existing file instead of appending to it.
                sw = new StreamWriter(targetDir + @"\" + Application.ProductName + ".config", false);
                sr.Serialize(sw, this);
                return true;
            }
            catch (Exception)
            {
                return false;
            }
            finally
            {
                // StreamWriter.Null is the sentinel for "never opened": if the path or the writer
                // constructor throws, sw keeps that value and nothing is closed.
                if (sw != StreamWriter.Null)
                {
                    sw.Close();
                    sw.Dispose();
                }
            }
        }

        public bool LoadSettings()
        {
            XmlSerializer sr = null;
            FileStream sw = null;
            AppSettings temp = null;

            try
            {
                sr = new XmlSerializer(typeof(AppSettings));
                FileInfo info = new FileInfo(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + @"\" + Application.CompanyName + @"\" + Application.ProductName + @"\" + Application.ProductVersion + @"\" + Application.ProductName + ".config");
                if (info.Exists)
                {
                    sw = info.OpenRead();
                    temp = (AppSettings)sr.Deserialize(sw);
                    CellDirectoryPath = temp.CellDirectoryPath;
                    BlockDirectoryPath = temp.BlockDirectoryPath;
                    MicroStationExecutablePath = temp.MicroStationExecutablePath;
                    return true;
                }
                // A missing file returns false and leaves the properties untouched, still null on
                // a fresh instance.
                return false;
            }
            catch (Exception)
            {
                // Fail silently because nothing is critical.
                return false;
            }
            finally
            {
                if (sw != null)
                {
                    sw.Close();
                    sw.Dispose();
                }
            }
        }
    }
}
