/*
 * Loads two XML pay item sources into static state. The pay item database is read from the path in
 * the current user's registry value "Custom" into pid, and AECMERGE.XML under the workspace folder
 * is read into PavementMarkingTool.Program.aecdb. InitializeControls loads the merge file and then
 * flattens pid's nested categories into masterListOfCategories, so pid must already be loaded or
 * pid.Categories throws. Lookups then scan the flat list by block name and description, or read
 * units from the merge data.
 */
using System.Linq;

namespace Common
{
    public class PayItemDBUtility
    {
        #region Statics

        /// <summary>
        /// Every category at every depth, with each parent placed before its children. It is filled
        /// only while empty.
        /// </summary>
        public static System.Collections.Generic.List<Category> masterListOfCategories = new System.Collections.Generic.List<Category>();
        /// <summary>
        /// The most recently loaded pay item database, which stays null until a load succeeds.
        /// </summary>
        public static PayitemDatabase pid = null;

        #endregion Statics
        
        /// <summary>
        /// The merge file is loaded first, so a missing AECMERGE.XML makes StreamReader throw
        /// before any categories are built.
        /// </summary>
        public static void InitializeControls()
        {
            InitializeAECMergeDatabase();            
            InitializeCategories();
        }

        /// <summary>
        /// Returns null when the key, the value or the file is missing, and pid then keeps any
        /// earlier value. Otherwise it loads the file and returns pid.
        /// </summary>
        public static PayitemDatabase InitializePayItemDatabase()
        {
            using Microsoft.Win32.RegistryKey rkey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(@"SOFTWARE\VB and VBA Program Settings\ZalroRa\Database", false);
            if(rkey == null)
            {
                return null;
            }
            
            var strCustomPath = rkey.GetValue("Custom") as string;
            if (string.IsNullOrEmpty(strCustomPath))
            {
                return null;
            }

            if(!System.IO.File.Exists(strCustomPath))
            {
                return null;
            }

            SetActivePID(strCustomPath);

            return pid;
        }

        /// <summary>
        /// Replaces pid, and deserialization errors propagate. Because masterListOfCategories is
        /// filled only while empty, it keeps the categories of the first database loaded.
        /// </summary>
        public static void SetActivePID(string fullPath)
        {
            using (System.IO.TextReader reader = new System.IO.StreamReader(fullPath))
            {
                System.Xml.Serialization.XmlSerializer deserializer = new System.Xml.Serialization.XmlSerializer(typeof(PayitemDatabase));
                pid = (PayitemDatabase)deserializer.Deserialize(reader);
            }
        }

        /// <summary>
        /// Returns the chosen file path, or an empty string when the dialog is cancelled.
        /// </summary>
        public static string BrowseForDbPath(string title)
        {
            using System.Windows.Forms.OpenFileDialog ofdf = new System.Windows.Forms.OpenFileDialog();
            ofdf.Filter = "Xml file (*.xml)|*.xml|All files (*.*)|*.*";
            ofdf.Multiselect = false;
            ofdf.Title = title;

            var res = ofdf.ShowDialog();
            if (res == System.Windows.Forms.DialogResult.OK)
            {
                return ofdf.FileName;
            }

            return string.Empty;
        }

        private static void InitializeCategories()
        {
            if (masterListOfCategories.Count == 0)
            {
                GetCategories(pid.Categories);
            }
        }

        /// <summary>
        /// Uses the cellname and the block member display name to find the Category that the block belongs
        /// Each payintem has a block cellname and a description which match the static block cellname and display name in the database
        /// The pay item number is parsed from the displayname
        /// </summary>
        /// <param name="memberDisplay"></param>
        /// <param name="cellName"></param>
        /// <returns></returns>
        private static Category FindCategoryFromBlockMemberDisplay(string memberDisplay, string cellName)
        {
            string pinumber = PiNumberFromMemberDisplay(memberDisplay);

            // Returns the first category in flattened order that has a pay item whose Block equals
            // cellName and whose Description equals the whole memberDisplay, both exact and
            // case-sensitive. If none matches, it returns null.
            foreach (Category cat in masterListOfCategories)
            {

                System.Collections.Generic.List<PayItem> categoryPis = cat.PayItems;
                foreach (PayItem pi in categoryPis)
                {
                    if (System.String.Equals(pi.attributes.Block, cellName) && System.String.Equals(pi.attributes.Description, memberDisplay))
                        return cat;
                }
            }

            return null;
        }

        /// <summary>
        /// Uses the same block and description test, limited to one category. A null category gives
        /// null.
        /// </summary>
        private static PayItem FindPayItemFromCellNameAndCategory(Category cat, string cellName, string memberDisplay)
        {
            if (cat == null)
                return null;

            System.Collections.Generic.List<PayItem> categoryPis = cat.PayItems;

            foreach (PayItem pi in categoryPis)
            {
                if (System.String.Equals(pi.attributes.Block, cellName) && System.String.Equals(pi.attributes.Description, memberDisplay))
                    return pi;
            }

            return null;
        }

        /// <summary>
        /// RightToLeft makes the match start from the end, so the text inside the last parentheses
        /// is taken: "Line (A) (B12)" gives "B12". Text without parentheses gives an empty string.
        /// </summary>
        private static string PiNumberFromMemberDisplay(string description)
        {
            System.Text.RegularExpressions.Regex rx = new System.Text.RegularExpressions.Regex(@"\((.*?)\)", System.Text.RegularExpressions.RegexOptions.RightToLeft);

            return rx.Match(description).Groups[1].Value;
        }

        /// <summary>
        /// A blank or whitespace Block never matches; otherwise the comparison is exact and
        /// case-sensitive.
        /// </summary>
        private static bool PIEqualsCellName(PayItem pi, string cellname)
        {
            if (string.IsNullOrWhiteSpace(pi.attributes.Block) || string.IsNullOrEmpty(pi.attributes.Block))
                return false;

            if (pi.attributes.Block.Equals(cellname))
                return true;

            return false;
        }

        /// <summary>
        /// Uses the same rule as PIEqualsCellName, applied to Id and the pay item number.
        /// </summary>
        private static bool PIMatchSelectedCombo(PayItem pi, string pinumber)
        {
            if (string.IsNullOrWhiteSpace(pi.attributes.Id) || string.IsNullOrEmpty(pi.attributes.Id))
                return false;

            if (pi.attributes.Id.Equals(pinumber))
                return true;

            return false;
        }

        /// <summary>
        /// Recursion runs depth-first, adding each category before its subcategories. Every nested
        /// Categories list must be non-null, even if empty.
        /// </summary>
        private static void GetCategories(System.Collections.Generic.List<Category> cats)
        {
            foreach (Category c in cats)
            {
                masterListOfCategories.Add(c);

                GetCategories(c.Categories);
            }
        }

        /// <summary>
        /// Takes the first merge item whose ID matches. No match, or any exception such as an
        /// unloaded aecdb or a missing UnitOfMeasure element, gives "EA". A missing units attribute
        /// gives null.
        /// </summary>
        public static string GetUnitOfMeasureFromAECMerge(string payitemnumber)
        {
            try
            {
                var payitem = PavementMarkingTool.Program.aecdb.payItems.FirstOrDefault(pitem => pitem.payItemID.ID == payitemnumber);
                if (payitem == null)
                {
                    return "EA";
                }

                return payitem.unitOfMeasure.units;
            }
            catch (System.Exception)
            {
                return "EA";
            }
        }

        public static void InitializeAECMergeDatabase()
        {
            var mergedbpath = string.Empty;
            string workspacePath = OrganizationUtility.PELTELINWorkspacePath();

            // When the workspace path is empty, Path.Combine returns the relative path alone,
            // which resolves against the current directory.
            mergedbpath = System.IO.Path.Combine(workspacePath, @"Data\Pay Item Data\AECMERGE.XML");
            SetActiveAECMergeDb(mergedbpath);
        }

        private static void SetActiveAECMergeDb(string fullPath)
        {
            using (System.IO.TextReader reader = new System.IO.StreamReader(fullPath))
            {
                System.Xml.Serialization.XmlSerializer deserializer = new System.Xml.Serialization.XmlSerializer(typeof(Common.AECObjects.AECMergeDatabase));
                // Overwrites the shared merge database, and read or deserialization errors
                // propagate to the caller.
                PavementMarkingTool.Program.aecdb = (Common.AECObjects.AECMergeDatabase)deserializer.Deserialize(reader);
            }
        }

        /// <summary>
        /// Reads the same registry value as InitializePayItemDatabase but does not check that the
        /// file exists.
        /// </summary>
        public static string GetPayItemDatabaseLocation()
        {
            using Microsoft.Win32.RegistryKey rkey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(@"SOFTWARE\VB and VBA Program Settings\ZalroRa\Database", false);
            if (rkey == null)
            {
                return string.Empty;
            }

            var strCustomPath = rkey.GetValue("Custom") as string;

            if (string.IsNullOrEmpty(strCustomPath))
            {
                return string.Empty;
            }

            return strCustomPath;
        }

    }
}
