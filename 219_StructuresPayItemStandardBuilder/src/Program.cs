/*
 * Starts the application. It stops with a message if the current time is before the configured
 * release date. Otherwise it opens MainForm with the path of the mapping spreadsheet beside the
 * executable. IsURLAvailable and MappingFileExists are static checks that can be called from
 * elsewhere, and they report false rather than throwing on network failure or a missing file.
 */
using System;
using System.IO;
using System.Reflection;
using System.Windows.Forms;

namespace StructuresPayItemStandardBuilder
{
    static class Program
    {
        /// <summary>
        /// The main entry point for the application.
        /// </summary>
        [STAThread]
        static void Main()
        {
            DateTime releaseDate = Properties.Settings.Default.ReleaseDate;
            DateTime compDate = DateTime.Now;
            // Local time is compared with the release setting; before it, the user gets an
            // information box and Main returns without creating the form.
            if (compDate < releaseDate)
            {
                MessageBox.Show("Online standards will not be available until " + releaseDate.ToShortDateString() +
                    "\nPlease check back after that date",
                    "Structures Standards Builder", MessageBoxButtons.OK, MessageBoxIcon.Information);
                return;
            }

            Application.EnableVisualStyles();

            // CodeBase is a file URI, so the resulting directory carries a "file:\" prefix, which
            // the Replace below strips to give a plain file-system path.
            string execPath = System.IO.Path.GetDirectoryName
                (Assembly.GetExecutingAssembly().CodeBase);

            string mappingFileName = execPath +
                @"\StructuresPayItemToStandardReferences.xlsx";
            mappingFileName = mappingFileName.Replace(@"file:\", "");

            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            Application.Run(new MainForm(mappingFileName));
        }
        //////////////////////////////////////////////////////////////////////////////////////////////////

        public static bool IsURLAvailable(string urlName, int timeout)
        {
            bool networkIsAvail;
            networkIsAvail = System.Net.NetworkInformation.NetworkInterface
                .GetIsNetworkAvailable();

            if (networkIsAvail == false)
            {
                return false;
            }
            try
            {
                System.Net.NetworkInformation.Ping ping =
                    new System.Net.NetworkInformation.Ping();
                byte[] buffer = new byte[32];
                System.Net.NetworkInformation.PingOptions pingOptions =
                    new System.Net.NetworkInformation.PingOptions();

                System.Net.NetworkInformation.PingReply reply =
                    ping.Send(urlName, timeout, buffer, pingOptions);
                if (reply != null)
                {
                    return (reply.Status == System.Net.NetworkInformation.IPStatus.Success);
                }
                else
                {
                    return false;
                }
            }
            catch
            {
                return false;
            }
        }

        //////////////////////////////////////////////////////////////////////////////////////////////////

        public static bool MappingFileExists(string structuresPayItemFilename)
        {
            FileInfo fi = new FileInfo(structuresPayItemFilename);
            if (fi.Exists)
            {
                return true;
            }
            else
            {
                return false;
            }
        }
    }
    [Serializable()]
    class TreeViewXML
    {
        internal object Bridge;
    }
}
