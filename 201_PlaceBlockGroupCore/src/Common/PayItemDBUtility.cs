/*
 * Loads two XML catalogues into shared static state: the cost-item database into pid, from a file
 * path kept in a per-user registry value, and a merge database into Program.aecdb, from a fixed
 * path under the workspace folder. InitializeControls loads the merge database and then flattens
 * pid's category tree into masterListOfCategories, so pid must already be set through
 * InitializePayItemDatabase or SetActivePID. The private lookups search that flattened list by
 * exact block name and description. GetUnitOfMeasureFromAECMerge reads units from the merge
 * database by item ID.
 */
using Autodesk.AutoCAD.DatabaseServices;

using Microsoft.Win32;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using System.Xml.Serialization;
using System.IO;

namespace Common
{
    /// <summary>
    /// Holds the loaded cost-item database and the flattened category list as shared static state.
    /// </summary>
    public class PayItemDBUtility
    {
        /// <summary>
        /// Categories appear depth-first, parent before children and earlier siblings before later
        /// ones, so a search over this list returns the first match in that order.
        /// </summary>
        public static List<Category> masterListOfCategories = new List<Category>();
        /// <summary>
        /// Stays null until a SetActivePID call succeeds. Each later successful call replaces it as
        /// a whole, but it does not reset masterListOfCategories.
        /// </summary>
        public static PayitemDatabase pid = null;

        /// <summary>
        /// Order matters: if loading the merge database throws, the categories are not built. If
        /// pid is still null, building them throws.
        /// </summary>
        public static void InitializeControls()
        {
            InitializeAECMergeDatabase();
            InitializeCategories();
        }

        public static PayitemDatabase InitializePayItemDatabase()
        {
            // Location comes from a per-user registry value; a missing key, empty value or missing
            // file gives null and leaves pid as it was.
            using var key = Registry.CurrentUser.OpenSubKey( "SOFTWARE\\VB and VBA Program Settings\\ZalroRa\\Database", false );
            if ( key == null )
            {
                return null;
            }

            var dbLoc = key.GetValue( "Custom" ) as string;
            if ( string.IsNullOrEmpty( dbLoc ) )
            {
                return null;
            }

            if ( !File.Exists( dbLoc ) )
            {
                return null;
            }

            SetActivePID( dbLoc );
            // This is the object that SetActivePID has just assigned.
            return pid;
        }

        /// <summary>
        /// Throws if the file is missing or not valid XML for the expected type.
        /// </summary>
        public static void SetActivePID( string fullPath )
        {
            using ( TextReader textReader = new StreamReader( fullPath ) )
            {
                XmlSerializer deserializer = new XmlSerializer( typeof( PayitemDatabase ) );
                // pid is assigned only after a complete parse, so a failed load keeps the previous
                // database.
                pid = (PayitemDatabase)deserializer.Deserialize( textReader );
            }
        }

        public static string BrowseForDbPath( string title )
        {
            using System.Windows.Forms.OpenFileDialog openFileDialog1 = new System.Windows.Forms.OpenFileDialog();
            openFileDialog1.Filter = "Xml file (*.xml)|*.xml|All files (*.*)|*.*";
            openFileDialog1.Multiselect = false;
            openFileDialog1.Title = title;
            if ( openFileDialog1.ShowDialog() == DialogResult.OK )
            {
                return openFileDialog1.FileName;
            }
            else
            {
                // An empty string means the dialog was cancelled.
                return string.Empty;
            }
        }

        private static void InitializeCategories()
        {
            // Filled only once; requires pid to be loaded first, or the call throws.
            if ( masterListOfCategories.Count == 0 )
            {
                GetCategories( pid.Categories );
            }
        }

        /// <summary>
        /// Compares Block and Description with exact, case-sensitive equality. Returns the category
        /// holding the first matching item in flattened order, or null when nothing matches.
        /// </summary>
        private static Category FindCategoryFromBlockMemberDisplay( string memberDisplay, string cellName )
        {
            //First we get the pinumber from the member display
            string pinumber = PiNumberFromMemberDisplay( memberDisplay );
            foreach ( var category in masterListOfCategories )
            {
                foreach ( var pItem in category.PayItems )
                {
                    if ( string.Equals( pItem.attributes.Block, cellName ) && string.Equals( pItem.attributes.Description, memberDisplay ) )
                    {
                        return category;
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Uses the same match rule as FindCategoryFromBlockMemberDisplay, but within a single
        /// category. When several items match, the first in PayItems wins.
        /// </summary>
        private static PayItem FindPayItemFromCellNameAndCategory( Category cat, string cellName, string memberDisplay )
        {
            if ( cat == null )
            {
                return null;
            }
            foreach ( var payItem in cat.PayItems )
            {
                if ( string.Equals( payItem.attributes.Block, cellName ) && string.Equals( payItem.attributes.Description, memberDisplay ) )
                {
                    return payItem;
                }
            }
            return null;
        }

        private static string PiNumberFromMemberDisplay( string description )
        {
            // Right-to-left matching takes the last parenthesized group, e.g. "Sign (123)" gives
            // "123"; with none it returns an empty string.
            Regex re = new Regex( @"\((.*?)\)", RegexOptions.RightToLeft );
            return re.Match( description ).Groups[ 1 ].Value;
        }

        /// <summary>
        /// Compares case-sensitively. A null, empty or whitespace Block never matches, even when
        /// cellname is empty too.
        /// </summary>
        private static bool PIEqualsCellName( PayItem pi, string cellname )
        {
            if ( string.IsNullOrWhiteSpace( pi.attributes.Block ) || string.IsNullOrEmpty( pi.attributes.Block ) )
            {
                return false;
            }
            if ( pi.attributes.Block.Equals( cellname ) )
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Compares case-sensitively, as PIEqualsCellName does for Block. A null, empty or
        /// whitespace Id never matches.
        /// </summary>
        private static bool PIMatchSelectedCombo( PayItem pi, string pinumber )
        {
            if ( string.IsNullOrWhiteSpace( pi.attributes.Id ) || string.IsNullOrEmpty( pi.attributes.Id ) )
            {
                return false;
            }
            if ( pi.attributes.Id.Equals( pinumber ) )
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Depth-first: each category is added before its sub-categories.
        /// </summary>
        private static void GetCategories( List<Category> cats )
        {
            foreach ( var category in cats )
            {
                masterListOfCategories.Add( category );
                // Every category must have a non-null Categories list, because foreach over null
                // throws. A leaf category therefore needs an empty list.
                GetCategories( category.Categories );
            }
        }

        public static string GetUnitOfMeasureFromAECMerge( string payitemnumber )
        {
            // Requires Program.aecdb to be loaded, or this throws. The ID must match exactly,
            // including case, and the first matching item is used.
            var payItem = PlaceBlockGroupCore.Program.aecdb.payItems.FirstOrDefault( pitem => pitem.payItemID.ID == payitemnumber );
            if ( payItem == null )
            {
                // Items not found in the merge database default to "EA".
                return "EA";
            }
            return payItem.unitOfMeasure.units;
        }

        public static void InitializeAECMergeDatabase()
        {
            string path = PlaceBlockGroupCore.OrganizationUtility.PELTELINWorkspacePath();
            // The workspace path must hold this relative file, or loading throws.
            SetActiveAECMergeDb( System.IO.Path.Combine( path, "Data\\Pay Item Data\\AECMERGE.XML" ) );
        }

        private static void SetActiveAECMergeDb( string fullPath )
        {
            using ( TextReader textReader = new StreamReader( fullPath ) )
            {
                XmlSerializer deserializer = new XmlSerializer( typeof( Common.AECObjects.AECMergeDatabase ) );
                var db = (Common.AECObjects.AECMergeDatabase)deserializer.Deserialize( textReader );
                // Like pid, the shared merge database is replaced only after a full parse
                // succeeds.
                PlaceBlockGroupCore.Program.aecdb = db;
            }
        }

        /// <summary>
        /// Reads the same registry value as InitializePayItemDatabase but does not check that the
        /// file exists. Unlike that method, it reports a missing key or value as an empty string
        /// rather than null.
        /// </summary>
        public static string GetPayItemDatabaseLocation()
        {
            using var key = Registry.CurrentUser.OpenSubKey( "SOFTWARE\\VB and VBA Program Settings\\ZalroRa\\Database", false );
            if ( key == null )
            {
                return string.Empty;
            }
            var value = key.GetValue( "Custom" ) as string;
            if ( string.IsNullOrEmpty( value ) )
            {
                return string.Empty;
            }
            return value;
        }
    }
}
