/*
 * Loads two XML databases and answers lookups against them. The pay item database is deserialized
 * into the shared field pid and the AEC merge database into BraviLia.SignsApp.aecdb. Each is found
 * by the same fallback: the path saved in Cadmanage user settings, then a fixed file under the
 * organization folder, then a file picked in an open dialog, and the winning path is saved back to
 * settings. InitializeControls needs pid loaded first, because it flattens pid's nested categories
 * into masterListOfCategories, which the cell name and description searches walk.
 */
namespace Common
{
    using Bentley.GeometryNET.Extensions;
    using Bentley.Interop.MicroStationDGN;
    using Bentley.MstnPlatformNET;
    using Bentley.MstnPlatformNET.InteropServices;
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;
    using System.Text.RegularExpressions;
    using System.Xml.Serialization;
    using Common.AECObjects;
    using Cadmanage;
    using Cadmanage.Properties;

    public class PayItemDBUtility
    {
        /// <summary>
        /// Depth-first flattening of every category and subcategory in pid, each parent before its
        /// children.
        /// </summary>
        public static List<Category> masterListOfCategories = new List<Category>();

        public static void InitializeControls()
        {
            InitializeAECMergeDatabase();
            // pid must already be set by InitializePayItemDatabase or SetActivePID, otherwise
            // reading its categories fails on null.
            InitializeCategories();
        }
        public static PayitemDatabase InitializePayItemDatabase()
        {
            string path = Cadmanage.Properties.Settings.Default.userPayItemDatabaseLocation;
            if (File.Exists(path))
            {
                SetActivePID(path);
                return pid;
            }
            // A saved path that no longer exists is cleared and saved before trying the default,
            // so if every step fails the setting stays empty.
            Cadmanage.Properties.Settings.Default.userPayItemDatabaseLocation = String.Empty;
            Cadmanage.Properties.Settings.Default.Save();

            // With an empty organization setting, Path.Combine returns the relative part alone,
            // which File.Exists resolves against the current directory.
            path = Path.Combine(OrganizationUtility.PELTELINOrganization(), "PELTELIN\\StandardsData\\payitemdb.xml");
            if (File.Exists(path))
            {
                Cadmanage.Properties.Settings.Default.userPayItemDatabaseLocation = path;
                Cadmanage.Properties.Settings.Default.Save();

                SetActivePID(path);
                return pid;
            }

            if (!File.Exists(path))
            {
                // A cancelled dialog returns an empty string, which fails File.Exists, so the
                // method returns null and leaves pid unchanged.
                path = BrowseForDbPath("Payitem Database");

                // fail out
                if (!File.Exists(path))
                    return null;
            }

            SetActivePID(path);
            Cadmanage.Properties.Settings.Default.userPayItemDatabaseLocation = path;
            Cadmanage.Properties.Settings.Default.Save();

            return pid;
        }

        public static void SetActivePID( string fullPath )
        {
            // Deserialization errors, such as XML that does not match PayitemDatabase, propagate
            // to the caller, and pid keeps its previous value because the assignment never runs.
            using(TextReader reader = new StreamReader(fullPath))
            {
                XmlSerializer xmlSerializer = new XmlSerializer(typeof(PayitemDatabase));
                pid = (PayitemDatabase) xmlSerializer.Deserialize(reader);
            }
        }

        public static string BrowseForDbPath(string title)
        {
            System.Windows.Forms.OpenFileDialog dlg = new System.Windows.Forms.OpenFileDialog();
            dlg.Filter = "Xml file (*.xml)|*.xml|All files (*.*)|*.*";
            dlg.Multiselect = false;
            dlg.Title = title;
            if (dlg.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                return dlg.FileName;
            else
                return string.Empty;
        }

        /// <summary>
        /// Shared active pay item database; null until SetActivePID succeeds, and replaced on each
        /// later call.
        /// </summary>
        public static PayitemDatabase pid = null;

        private static void InitializeCategories()
        {
            // Fills only while the list is empty, so a second call adds no duplicates, and a
            // database loaded later is not re-read here while the list holds entries.
            if (masterListOfCategories.Count == 0)
            {
                GetCategories(pid.Categories);
            }
        }

        private static Category FindCategoryFromBlockMemberDisplay(string memberDisplay, string cellName)
        {
            string pinumber = PiNumberFromMemberDisplay(memberDisplay);

            // Returns the first category in flattened order that holds an item whose Block equals
            // cellName and whose Description equals memberDisplay, both compared case-sensitively;
            // null when none match.
            foreach (Category cat in masterListOfCategories)
            {
                foreach (PayItem pi in cat.PayItems)
                {
                    if (string.Equals(pi.attributes.Block, cellName) && string.Equals(pi.attributes.Description, memberDisplay))
                    {
                        return cat;
                    }


                }
            }
            return null;
        }

        private static PayItem FindPayItemFromCellNameAndCategory(Category cat, string cellName, string memberDisplay)
        {
            // A null category gives null, so the result of FindCategoryFromBlockMemberDisplay can
            // be passed straight in.
            if (cat == null)
                return null;

            foreach (PayItem pi in cat.PayItems)
            {
                if (string.Equals(pi.attributes.Block, cellName) && string.Equals(pi.attributes.Description, memberDisplay))
                {
                    return pi;
                }
            }
            return null;
        }

        private static string PiNumberFromMemberDisplay(string description)
        {
            // RightToLeft with a lazy group picks the last parenthesized text, so "Post (A) (B)"
            // yields "B". Text with no parentheses yields an empty string, because a failed
            // match's groups are empty.
            Regex rx = new Regex(@"\((.*?)\)", RegexOptions.RightToLeft);
            return rx.Match(description).Groups[1].Value;
        }

        private static bool PIEqualsCellName(PayItem pi, string cellname)
        {
            // A null, empty or whitespace Block never matches, even against an equally blank
            // cellname; otherwise the comparison is exact and case-sensitive.
            if (string.IsNullOrWhiteSpace(pi.attributes.Block) || string.IsNullOrEmpty(pi.attributes.Block))
                return false;

            if(pi.attributes.Block.Equals(cellname))
            {
                return true;
            }

            return false;
        }

        private static bool PIMatchSelectedCombo(PayItem pi, string pinumber)
        {
            // Same rule as PIEqualsCellName, applied to the item Id.
            if (String.IsNullOrWhiteSpace(pi.attributes.Id) || String.IsNullOrEmpty(pi.attributes.Id))
                return false;

            if (pi.attributes.Id.Equals(pinumber))
            {
                return true;
            }

            return false;
        }


        private static void GetCategories(List<Category> cats)
        {
            // Each category is added before its children (pre-order); every Categories list
            // reached must be non-null.
            foreach (Category d in cats)
            {
                masterListOfCategories.Add(d);

                GetCategories(d.Categories);
            }
        }

        public static string GetUnitOfMeasureFromAECMerge(string payitemnumber)
        {
            try
            {
                // The first AEC pay item whose ID equals the number exactly supplies the unit.
                Common.AECObjects.PayItem pay = BraviLia.SignsApp.aecdb.payItems.FirstOrDefault(pitem => pitem.payItemID.ID == payitemnumber);
                // A missing item gives "EA". Any exception also gives "EA", for example aecdb not
                // loaded yet or an item without UnitOfMeasure. A UnitOfMeasure with no units
                // attribute returns null.
                if (pay == null)
                    return "EA"; 

                return pay.unitOfMeasure.units;
            }
            catch (Exception)
            {
                return "EA";
            }
        }

        public static void InitializeAECMergeDatabase()
        {
            string path = Cadmanage.Properties.Settings.Default.userAECMergeDatabaseLocation;
            if (File.Exists(path))
            {
                SetActiveAECMergeDb(path);
                return;
            }
            
            // Same fallback order as the pay item database, with a non-existent saved path cleared
            // first.
            Cadmanage.Properties.Settings.Default.userAECMergeDatabaseLocation = String.Empty;
            Cadmanage.Properties.Settings.Default.Save();

            path = Path.Combine(OrganizationUtility.PELTELINOrganization(), "PELTELIN\\Asset Manager\\AECMERGE.XML");
            if (File.Exists(path))
            {
                Cadmanage.Properties.Settings.Default.userAECMergeDatabaseLocation = path;
                Cadmanage.Properties.Settings.Default.Save();

                SetActiveAECMergeDb(path);
                return;
            }

            if (!File.Exists(path))
            {
                // Cancelling leaves aecdb unchanged and the setting empty.
                path = BrowseForDbPath("AEC Merge Database");

                // fail out
                if (!File.Exists(path))
                    return;
            }

            SetActiveAECMergeDb(path);
            Cadmanage.Properties.Settings.Default.userAECMergeDatabaseLocation = path;
            Cadmanage.Properties.Settings.Default.Save();
        }
        private static void SetActiveAECMergeDb(string fullPath)
        {
            using (TextReader reader = new StreamReader(fullPath))
            {
                XmlSerializer xmlSerializer = new XmlSerializer(typeof(Common.AECObjects.AECMergeDatabase));
                // Stored on BraviLia.SignsApp.aecdb, which GetUnitOfMeasureFromAECMerge reads.
                BraviLia.SignsApp.aecdb = (Common.AECObjects.AECMergeDatabase)xmlSerializer.Deserialize(reader);
            }
        }

        /// <summary>
        /// Resolves the path without loading the file or opening a dialog. A saved path that exists
        /// is returned; otherwise the setting is cleared and the organization default is adopted
        /// and saved if present.
        /// </summary>
        public static string GetPayItemDatabaseLocation()
        {
            // First try something the user could have set
            string fileName = Cadmanage.Properties.Settings.Default.userPayItemDatabaseLocation;

            if (File.Exists(fileName))
                return fileName;

            // If file is not where it's supposed to be, blank it out.
            Cadmanage.Properties.Settings.Default.userPayItemDatabaseLocation = String.Empty;
            Cadmanage.Properties.Settings.Default.Save();

            // okay now we adopt default
            string defaultLoc = OrganizationUtility.PELTELINOrganization();
            if (string.IsNullOrEmpty(defaultLoc))
            {
                // Without an organization folder no default can be built, so the value read from
                // settings at the start is returned.
                LogUtility.LogTrace(@"Unable to find registry key,  PELTELIN_ORGANIZATION");
                return fileName;
            }
            string file = Path.Combine(defaultLoc, "PELTELIN\\StandardsData\\payitemdb.xml");

            if (File.Exists(file))
            {
                fileName = file;
                Cadmanage.Properties.Settings.Default.userPayItemDatabaseLocation = fileName;
                Cadmanage.Properties.Settings.Default.Save();
            }

            // The result is either an existing file or the original setting value, which need not
            // exist on disk.
            return fileName;
        }
    }

}
