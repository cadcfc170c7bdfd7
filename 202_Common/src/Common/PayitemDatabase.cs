/*
 * Loads the pay item database XML once into a static instance and searches its nested category
 * tree for pay items. On first access, Instance resolves the file path, saves it to user settings,
 * falls back to a file dialog, and deserializes the file; later accesses return the cached object.
 * Each lookup walks the categories depth-first and returns the first match.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml.Serialization;

namespace Common
{
    /// <summary>
    /// This class is used to read the payitem database xml.
    /// The payitems are organized by categories and the categories are nested
    /// The final list is a master list of all categories with no parent.
    ///
    /// Singleton loads the pay item database file only once.
    /// </summary>
    [Serializable]
    [XmlRoot("PayitemDatabase")]
    public class PayitemDatabase
    {
        /// <summary>
        /// Stays null until a load succeeds, so after a cancelled dialog the next Instance access
        /// tries again.
        /// </summary>
        private static PayitemDatabase payitemDatabase;

        public static PayitemDatabase Instance
        {
            get
            {
                if (payitemDatabase == null)
                {
                    string dataFile = PayItemDBUtility.GetDatabaseLocation("payitemdb.xml");

                    // The resolved path is saved before the existence check, even when it is empty
                    // or points to no file.
                    Properties.Settings.Default.userPayItemDatabaseLocation = dataFile;
                    Properties.Settings.Default.Save();

                    if (!File.Exists(dataFile))
                    {
                        // Cancelling the dialog yields an empty string, which fails the check
                        // below, so Instance returns null.
                        dataFile = PayItemDBUtility.BrowseForDbPath("Payitem Database");

                        if (!File.Exists(dataFile))
                        {
                            return null;
                        }
                    }

                    // If the XML is malformed, Deserialize throws out of the getter and the cache
                    // stays null.
                    using (TextReader reader = new StreamReader(dataFile))
                    {
                        var serializer = new XmlSerializer(typeof(PayitemDatabase));
                        payitemDatabase = (PayitemDatabase)serializer.Deserialize(reader);
                    }
                }
                return payitemDatabase;
            }
        }

        //We are not reading the payitemdb.xml file if anything else in it. This master list refers to a list of categories
        // Each Category can have pay items AND a nested list of categories in it.

        [XmlElement("Category")]
        public List<Category> Categories { get; set; }

        private PayItem GetPayItem(Category category, string payItemNumber, string payItemDescription)
        {
            foreach (var payItem in category.PayItems)
            {
                // Both sides are lowercased and trimmed, so the number " 101-1 " matches "101-1",
                // and the description "Sign" matches "sign ".
                if (payItem.attributes.Id.ToLower().Trim().Equals(payItemNumber.ToLower().Trim()) && payItem.attributes.Description.ToLower().Trim().Equals(payItemDescription.ToLower().Trim()))
                {
                    return payItem;
                }
            }

            // Subcategories are searched only after none of this category's own items match.
            foreach (var cat in category.Categories)
            {
                var payItem = GetPayItem(cat, payItemNumber, payItemDescription);
                if (payItem != null)
                {
                    return payItem;
                }
            }
            return null;
        }

        public PayItem GetPayItem(string payItemNumber, string payItemDescription)
        {
            foreach (var category in Categories)
            {
                var payItem = GetPayItem(category, payItemNumber, payItemDescription);
                if (payItem != null)
                {
                    return payItem;
                }
            }
            return null;
        }

        /// <summary>
        /// Works like the overload that also takes a description but matches on the number alone,
        /// so when several items share a number, the first one reached wins.
        /// </summary>
        private PayItem GetPayItem(Category category, string payItemNumber)
        {
            foreach (var payItem in category.PayItems)
            {
                if (payItem.attributes.Id.ToLower().Trim().Equals(payItemNumber.ToLower().Trim()))
                {
                    return payItem;
                }
            }

            foreach (var cat in category.Categories)
            {
                var payItem = GetPayItem(cat, payItemNumber);
                if (payItem != null)
                {
                    return payItem;
                }
            }
            return null;
        }

        public PayItem GetPayItem(string payItemNumber)
        {
            foreach (var category in Categories)
            {
                var payItem = GetPayItem(category, payItemNumber);
                if (payItem != null)
                {
                    return payItem;
                }
            }
            return null;
        }

        /// <summary>
        /// Titles must match exactly, including case, and Pavement Markers must sit directly under
        /// the top-level Pavement Markings category.
        /// </summary>
        public List<PayItem> GetMarkers()
        {
            foreach (var category in Categories)
            {
                if (string.Equals(category.Title, "Pavement Markings"))
                {
                    foreach (var subcategory in category.Categories)
                    {
                        if (string.Equals(subcategory.Title, "Pavement Markers"))
                        {
                            // Returns the cached database's own list, so changes to it alter the
                            // shared data.
                            return subcategory.PayItems;
                        }
                    }
                }
            }

            // Callers get an empty list rather than null when either title is absent.
            return new List<PayItem>();
        }
    }
}
