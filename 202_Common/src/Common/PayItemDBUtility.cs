using Bentley.DgnPlatformNET;
using Common.AECObjects;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using System.Xml.Serialization;

namespace Common
{
    public class PayItemDBUtility
    {
        /// <summary>
        /// Flat list of every category at every depth, filled once by GetCategories.
        /// </summary>
        public static List<Category> masterListOfCategories = new List<Category>();
        private static PayitemDatabase pid { get; set; }

        /// <summary>
        /// The AEC merge database the add-ins share (each add-in's own aecdb reads this one).
        /// </summary>
        public static AECMergeDatabase aecdb { get; set; }

        /// <summary>
        /// The AEC merge reference is loaded before categories are flattened.
        /// </summary>
        public static void InitializeControls()
        {
            InitializeAECMergeDatabase();

            InitializeCategories();
        }

        /// <summary>
        /// Checks the app.config setting called userPayItemDatabaseLocation
        /// if the user did try to change the path to the payitemdb.xml file
        /// and if its incorrect, opens a file dialog asking the user for the pay item database
        /// </summary>
        public static PayitemDatabase InitializePayItemDatabase()
        {
            string fullPath;

            // When the standards variable is defined it wins, and the path is used without
            // checking that the file exists.
            if (ConfigurationManager.IsVariableDefined("PELTELIN_STANDARDSDATA"))
            {
                string peltelin_standardsdataDir = ConfigurationManager.GetVariable("PELTELIN_STANDARDSDATA");
                // The setting is updated here but not saved.
                Properties.Settings.Default.userPayItemDatabaseLocation = Path.Combine(peltelin_standardsdataDir, "payitemdb.xml");

                return SetActivePID(Properties.Settings.Default.userPayItemDatabaseLocation);
            }
            else
            {
                // try reading from the app.config
                fullPath = Properties.Settings.Default.userPayItemDatabaseLocation;

                if (File.Exists(fullPath))
                {
                    return SetActivePID(fullPath);
                }
                else
                {
                    // file might have been moved, the user might have tw paycells and paycell database settings file. paycell probably got set without user allocation
                    Properties.Settings.Default.userPayItemDatabaseLocation = string.Empty;
                    Properties.Settings.Default.Save();

                    // the app.config file did not have the correct location. Try to find one.
                    fullPath = Path.Combine(OrganizationUtility.PELTELINOrganization(), @"PELTELIN\StandardsData\payitemdb.xml");

                    if (File.Exists(fullPath))
                    {
                        Properties.Settings.Default.userPayItemDatabaseLocation = fullPath;
                        Properties.Settings.Default.Save();

                        return SetActivePID(fullPath);
                    }

                    // Always true here, since the existing file was handled above.
                    if (!File.Exists(fullPath))
                    {
                        //user needs to switch to a new db from the USB
                        fullPath = BrowseForDbPath("Payitem Database");

                        // user default is not correct.   cancel button pressed
                        if (!File.Exists(fullPath))
                        {
                            return null;
                        }
                    }

                    Properties.Settings.Default.userPayItemDatabaseLocation = fullPath;
                    Properties.Settings.Default.Save();

                    return SetActivePID(fullPath);
                }
            }
        }

        /// <summary>
        /// Reads the file into the shared pid used by category lookups; a missing or bad file
        /// throws.
        /// </summary>
        public static PayitemDatabase SetActivePID(string fullPath)
        {
            using (TextReader reader = new StreamReader(fullPath))
            {
                var serializer = new XmlSerializer(typeof(PayitemDatabase));
                pid = (PayitemDatabase)serializer.Deserialize(reader);
                return pid;
            }
        }

        /// <summary>
        /// Returns the chosen file, or an empty string when the dialog is cancelled.
        /// </summary>
        public static string BrowseForDbPath(string title)
        {
            OpenFileDialog dialog = new OpenFileDialog();

            dialog.Filter = "Xml file (*.xml)|*.xml|All files (*.*)|*.*";
            dialog.Multiselect = false;
            dialog.Title = title;

            if (dialog.ShowDialog() == DialogResult.OK)
            {
                return dialog.FileName;
            }

            return string.Empty;
        }

        /// <summary>
        /// Flattens only on the first call; pid must already be loaded or this throws.
        /// </summary>
        private static void InitializeCategories()
        {
            if (masterListOfCategories.Count == 0)
            {
                GetCategories(pid.Categories);
            }
        }

        /// <summary>
        /// Finds the Category that holds a PayItem with the given cell name and description
        /// </summary>
        /// <param name="memberDisplay"></param>
        /// <param name="cellName"></param>
        private static Category FindCategoryFromBlockMemberDisplay(string memberDisplay, string cellName)
        {
            // The number taken here is not used in the search below.
            string payItemNumber = PiNumberFromMemberDisplay(memberDisplay);

            // have to work around this as Linq doesnt support nested where queries
            foreach (Category cat in masterListOfCategories)
            {
                foreach (var pi in cat.PayItems)
                {
                    // Matches the cell name and full description exactly, including case.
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
            if (cat == null)
                return null;

            foreach (var pi in cat.PayItems)
            {
                if (string.Equals(pi.attributes.Block, cellName) && string.Equals(pi.attributes.Description, memberDisplay))
                {
                    return pi;
                }
            }

            return null;
        }

        /// <summary>
        /// Right to left finds the last bracketed text; for "project (4430184)" it gives "4430184",
        /// and empty text when there are no brackets.
        /// </summary>
        private static string PiNumberFromMemberDisplay(string description)
        {
            // pull the PI number from the description itself
            //'project (4430184)'
            Regex r = new Regex(@"\((.*?)\)", RegexOptions.RightToLeft);

            var piNumber = r.Match(description).Groups[1].Value;

            return piNumber;
        }

        private static bool PIEqualsCellName(PayItem pi, string cellname)
        {
            if (string.IsNullOrWhiteSpace(pi.attributes.Block))
            {
                return false;
            }

            if (pi.attributes.Block.Equals(cellname))
            {
                return true;
            }

            return false;
        }

        private static bool PIMatchSelectedCombo(PayItem pi, string pinumber)
        {
            if (string.IsNullOrWhiteSpace(pi.attributes.Id))
            {
                return false;
            }

            if (pi.attributes.Id.Equals(pinumber))
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Adds categories parent first, then their subcategories, depth first.
        /// </summary>
        private static void GetCategories(List<Category> cats)
        {
            foreach (var cat in cats)
            {
                masterListOfCategories.Add(cat);

                GetCategories(cat.Categories);
            }
        }

        /// <summary>
        /// Defaults to "EA" when the reference is not loaded, the item is not found, or any lookup
        /// fails.
        /// </summary>
        public static string GetUnitOfMeasureFromAECMerge(string payitemnumber)
        {
            try
            {
                var payItem = aecdb.payItems.FirstOrDefault(pitem => pitem.payItemID.ID == payitemnumber);
                if (payItem == null)
                {
                    return "EA";
                }

                return payItem.unitOfMeasure.units;
            }
            catch (Exception)
            {
                return "EA";
            }
        }

        /// <summary>
        /// Tries the asset manager variable, then the saved path, then the organization folder,
        /// then a file dialog.
        /// </summary>
        public static bool InitializeAECMergeDatabase()
        {
            if (ConfigurationManager.IsVariableDefined("PELTELIN_ASSETMANAGER"))
            {
                var variable = ConfigurationManager.GetVariable("PELTELIN_ASSETMANAGER");
                // The setting is changed here but not saved, and the file is read without checking
                // it exists.
                Properties.Settings.Default.userAECMergeDatabaseLocation = Path.Combine(variable, "AECMERGE.XML");
                SetActiveAECMergeDb(Properties.Settings.Default.userAECMergeDatabaseLocation);
                return true;
            }

            string fullPath = Properties.Settings.Default.userAECMergeDatabaseLocation;

            if (File.Exists(fullPath))
            {
                SetActiveAECMergeDb(fullPath);
                return true;
            }
            else
            {
                Properties.Settings.Default.userAECMergeDatabaseLocation = string.Empty;
                Properties.Settings.Default.Save();

                // the app.config file did not have the correct location. Try to find one.
                fullPath = Path.Combine(OrganizationUtility.PELTELINOrganization(), @"PELTELIN\Asset Manager\AECMERGE.XML");

                if (File.Exists(fullPath))
                {
                    Properties.Settings.Default.userAECMergeDatabaseLocation = fullPath;
                    Properties.Settings.Default.Save();
                    SetActiveAECMergeDb(fullPath);
                    return true;
                }

                if (!File.Exists(fullPath))
                {
                    //user needs to switch to a new db from the USB
                    fullPath = BrowseForDbPath("AEC Merge Database");

                    // user default is not correct.   cancel button pressed
                    if (!File.Exists(fullPath))
                    {
                        // Cancelling still returns true, leaving the reference unloaded so units
                        // fall back to "EA".
                        return true;
                    }
                }

                SetActiveAECMergeDb(fullPath);

                Properties.Settings.Default.userAECMergeDatabaseLocation = fullPath;
                Properties.Settings.Default.Save();
                return true;
            }
        }

        /// <summary>
        /// Replaces the shared aecdb with the file contents; throws on a missing or bad
        /// file.
        /// </summary>
        private static void SetActiveAECMergeDb(string fullPath)
        {
            using (TextReader reader = new StreamReader(fullPath))
            {
                var serializer = new XmlSerializer(typeof(AECMergeDatabase));
                aecdb = (AECMergeDatabase)serializer.Deserialize(reader);
            }
        }

        /// <summary>
        /// Returns the standards folder path without checking the file exists, otherwise the
        /// organization path only when the file exists, otherwise empty text.
        /// </summary>
        public static string GetDatabaseLocation(string dbFileName)
        {
            if (ConfigurationManager.IsVariableDefined("PELTELIN_STANDARDSDATA"))
            {
                var documentFullPath = Path.Combine(ConfigurationManager.GetVariable("PELTELIN_STANDARDSDATA"), dbFileName);
                return documentFullPath;
            }

            var microstationOrg = OrganizationUtility.PELTELINOrganization();

            if (string.IsNullOrWhiteSpace(microstationOrg))
            {
                LogUtility.LogTrace("Unable to find registry key,  PELTELIN_ORGANIZATION");
                return string.Empty;
            }

            var fullPath = Path.Combine(microstationOrg, "PELTELIN\\StandardsData\\" + dbFileName);

            if (File.Exists(fullPath))
            {
                return fullPath;
            }

            return string.Empty;
        }
    }
}
