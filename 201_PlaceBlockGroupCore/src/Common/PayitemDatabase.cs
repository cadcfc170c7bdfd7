/*
 * Loads the pay item catalogue from an XML file once and serves lookups over its category tree.
 * Instance finds the file through PayItemDBUtility, asks the user to browse when the file is
 * missing, deserializes it and caches the result for later calls. The GetPayItem overloads search
 * the top-level categories in order, depth first, and return the first match. GetMarkers returns
 * one fixed branch of the tree.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using System.Xml.Serialization;
using System.Windows.Forms;
using System.IO;
namespace Common
{
    [Serializable()]
    [System.Xml.Serialization.XmlRootAttribute("PayitemDatabase")]
    public class PayitemDatabase
    {
        /// <summary>
        /// Shared cache behind Instance; it stays null until a load succeeds.
        /// </summary>
        private static PayitemDatabase payitemDatabase;
        public static PayitemDatabase Instance
        {
            get
            {
                if (payitemDatabase == null)
                {
                    string path = PayItemDBUtility.GetPayItemDatabaseLocation();
                    // If neither the configured path nor the browsed one exists, null is returned
                    // and nothing is cached, so the next access tries again and may prompt again.
                    if(File.Exists(path) == false)
                    {
                        path = PayItemDBUtility.BrowseForDbPath("Payitem Database");
                        if(File.Exists(path) == false)
                        {
                            return null;
                        }
                    }
                    using (TextReader reader = new StreamReader(path))
                    {
                        // Only the first successful load reads the file; later calls reuse the
                        // cached object even if the file has changed since.
                        System.Xml.Serialization.XmlSerializer serializer = new System.Xml.Serialization.XmlSerializer(typeof(PayitemDatabase));
                        payitemDatabase = (PayitemDatabase)serializer.Deserialize(reader);
                    }
                }
                return payitemDatabase;
            }
        }


        [System.Xml.Serialization.XmlElement("Category")]
        public System.Collections.Generic.List<Category> Categories { get; set; }
        /// <summary>
        /// Checks a category's own items before descending into its subcategories, so a match at a
        /// shallower level wins over a deeper one. Id and Description must both match exactly, in
        /// an ordinal, case-sensitive comparison.
        /// </summary>
        private PayItem GetPayItem(Category category, string payItemNumber, string payItemDescription)
        {
            foreach (var payItem in category.PayItems)
            {
                if (string.Equals(payItem.attributes.Id, payItemNumber) && string.Equals(payItem.attributes.Description, payItemDescription))
                {
                    return payItem;
                }
            }
            foreach (var category2 in category.Categories)
            {
                var retPayItem = GetPayItem(category2, payItemNumber, payItemDescription);
                if (retPayItem != null)
                {
                    return retPayItem;
                }
            }
            return null;
        }
        public PayItem GetPayItem(string payItemNumber, string payItemDescription)
        {
            foreach (Category category1 in Categories)
            {
                PayItem payItem = GetPayItem(category1, payItemNumber, payItemDescription);
                if (payItem != null)
                {
                    return payItem;
                }
            }
            return null;
        }

        /// <summary>
        /// Same depth-first search as above, matching on Id alone; when several items share an Id,
        /// the first one reached is returned.
        /// </summary>
        private PayItem GetPayItem(Category category, string payItemNumber)
        {
            foreach (var payItem in category.PayItems)
            {
                if (string.Equals(payItem.attributes.Id, payItemNumber))
                {
                    return payItem;
                }
            }
            foreach (var category2 in category.Categories)
            {
                var retPayItem = GetPayItem(category2, payItemNumber);
                if (retPayItem != null)
                {
                    return retPayItem;
                }
            }
            return null;
        }
        public PayItem GetPayItem(string payItemNumber)
        {
            foreach (Category category1 in Categories)
            {
                var payItem = GetPayItem(category1, payItemNumber);
                if (payItem != null)
                {
                    return payItem;
                }
            }
            return null;
        }
        /// <summary>
        /// Returns the items of the Pavement Markers subcategory under the top-level Pavement
        /// Markings category; both titles must match exactly. The list returned is the one the
        /// category holds, so changing it changes the cached database. With no such branch a new
        /// empty list is returned.
        /// </summary>
        public List<PayItem> GetMarkers()
        {
            foreach (Category category1 in Categories)
            {
                if (string.Equals(category1.Title, "Pavement Markings"))
                {
                    foreach (Category category2 in category1.Categories)
                    {
                        if (string.Equals(category2.Title, "Pavement Markers"))
                        {
                            return category2.PayItems;
                        }
                    }
                }
            }
            return new List<PayItem>();
        }

        /// <summary>
        /// Parameterless constructor that XmlSerializer needs in order to create the root object.
        /// </summary>
        public PayitemDatabase()
        {
        }
    }
}
