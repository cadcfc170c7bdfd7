/*
 * Loads the pay item catalog from two XML files into one lazily created singleton and answers
 * lookups by category title. The first file read becomes the instance. The second file's
 * Signalization subcategories are appended to those of the first, so later lookups through
 * GetSignalization see both. Most queries go from the top level into the category whose title
 * contains "Signalization", then pick a child by a substring of its title taken from the Constants
 * tables.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml.Serialization;
using System.Windows.Forms;
using Common;

namespace Signals
{
    [Serializable()]
    [XmlRoot("PayitemDatabase")]
    public class PayitemDatabase
    {
        /// <summary>
        /// Shared by all callers; it is null until Instance first runs InitializeInstance.
        /// </summary>
        private static PayitemDatabase _instance;

        [XmlElement("Category")]
        public List<Category> Categories { get; set; } = new List<Category>();

        protected PayitemDatabase() { }

        static void InitializeInstance()
        {
            // The stored database location setting is cleared and saved before each load, and the
            // paths come from PayItemDBUtility instead.
            Properties.Settings.Default.PayItemDatabaseLocation = string.Empty;
            Properties.Settings.Default.Save();

            string path = PayItemDBUtility.GetDatabaseLocation("payitemdb.xml");
            string mastArmsPath = PayItemDBUtility.GetDatabaseLocation("MastArmsDB.xml");
            // The order matters: payitemdb.xml is read first so it becomes the instance, and
            // MastArmsDB.xml is merged into it.
            ReadInstance(path);
            ReadInstance(mastArmsPath);

            // If neither file exists an empty database is used, so Instance never returns null.
            if (_instance == null)
                _instance = new PayitemDatabase();
        }
        static void ReadInstance(string fullPath)
        {
            if (!File.Exists(fullPath))
            {

                // A missing file only raises a message box, and loading goes on with the other
                // file.
                Bentley.DgnPlatformNET.NotificationManager.OpenMessageBox(
                    Bentley.DgnPlatformNET.NotificationManager.MessageBoxType.Ok,
                    string.Format("The PayItem Database file {0} was not found", fullPath),
                    Bentley.DgnPlatformNET.NotificationManager.MessageBoxIconType.Critical);
            }
            else
            {
                using (TextReader reader = new StreamReader(fullPath))
                {
                    XmlSerializer serializer = new XmlSerializer(typeof(PayitemDatabase));
                    PayitemDatabase temp = (PayitemDatabase)serializer.Deserialize(reader);
                    // Only the Signalization subcategories of a later file are merged; its other
                    // top-level categories are dropped.
                    if (_instance == null)
                    {
                        _instance = temp;
                    }
                    else
                        _instance.GetSignalization().Categories.AddRange(temp.GetSignalization().Categories);
                }
            }
        }
        static String BrowseForPath()
        {
            System.Windows.Forms.OpenFileDialog openFileDialog = new System.Windows.Forms.OpenFileDialog();
            openFileDialog.Filter = "Xml file (*.xml)|*.xml|All files (*.*)|*.*";
            openFileDialog.Multiselect = false;
            openFileDialog.Title = "Payitem Database";
            DialogResult result = openFileDialog.ShowDialog();
            if (result == DialogResult.OK)
                return openFileDialog.FileName;
            return string.Empty;
        }
        public static PayitemDatabase Instance
        {
            get
            {
                if (_instance == null)
                    InitializeInstance();

                return _instance;
            }
        }
        Category GetSignalization()
        {
            // Substring match on the first top-level category whose title contains
            // "Signalization".
            return Categories.Find(x => x.Title.Contains("Signalization"));
        }
        Category GetPayItemGroup(PayItemGroup payItemGroup)
        {
            // The enum value indexes Constants.PayItemGroups, and the match is made among
            // top-level categories, not inside Signalization.
            return Categories.Find(x => x.Title.Contains(Constants.PayItemGroups[(int)payItemGroup]));
        }
        public Category GetHighwayLighting()
        {
            return GetPayItemGroup(PayItemGroup.HighwayLighting);
        }
        public List<Category> GetCategories()
        {
            // An empty database yields an empty list without looking anything up.
            if (Categories.Count == 0)
                return new List<Category>();

            return GetSignalization().Categories;
        }
        public List<Category> GetCategories(PayItemType payItemType)
        {
            // The enum value indexes Constants.PayItemTypes, and that text is matched against the
            // titles of the Signalization children.
            List<Category> categories = GetCategories(Constants.PayItemTypes[(int)payItemType]);
            return categories;
        }
        public List<PayItem> GetPayItems(PayItemType payItemType)
        {
            return GetPayItems(Constants.PayItemTypes[(int)payItemType]);
        }
        List<Category> GetCategories(string filter)
        {
            Category cat;
            // Takes the first child of Signalization whose title contains the filter; no match
            // gives an empty list.
            cat = GetCategories().Find(CAT => CAT.Title.Contains(filter));
            if (cat == null)
                return new List<Category>();

            return cat.Categories;
        }
        List<PayItem> GetPayItems(string filter)
        {
            Category topCat;

            topCat = GetSignalization();
            if (topCat == null)
                return new List<PayItem>();

            Category cat;
            // Uses the same title search as GetCategories(string) but returns the pay items of the
            // matching child instead of its subcategories.
            cat = topCat.Categories.Find(CAT => CAT.Title.Contains(filter));
            if (cat == null)
                return new List<PayItem>();

            return cat.PayItems;
        }
        List<PayItem> GetHighwayPayItems(string filter)
        {
            Category topCat;

            topCat = GetSignalization();
            if (topCat == null)
                return new List<PayItem>();

            Category cat;
            // Uses the same search and returns the same result as GetPayItems(string).
            cat = topCat.Categories.Find(CAT => CAT.Title.Contains(filter));
            if (cat == null)
                return new List<PayItem>();

            return cat.PayItems;
        }
    }
}
