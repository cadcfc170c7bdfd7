/*
 * Deserializes the pay item database XML into a tree of categories, each holding subcategories and
 * pay items with their attributes. Instance loads payitemdb.xml once, asks the user to browse for
 * a file when it is absent, and keeps the result for later calls. The GetPayItem overloads search
 * that tree depth-first by Id alone or by Id and description. GetMarkers picks out one fixed
 * category.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;

namespace Common {
    [Serializable, XmlRoot("PayitemDatabase")]
    public class PayitemDatabase {

        #region Singleton
        /// <summary>
        /// Stays null after a failed load, so the next Instance call tries again.
        /// </summary>
        private static PayitemDatabase payitemDatabase;

        public static PayitemDatabase Instance {
            get {
                if (payitemDatabase == null) {
                    //get default payitemdb.xml database location, not user database in appdata
                    string databasePath = PayItemDBUtility.GetDatabaseLocation("payitemdb.xml");

                    // The default path is written to the user setting and saved on every load,
                    // before anyone checks that the file exists.
                    PavementMarkingToolsCore.Properties.Settings.Default.userPayItemDatabaseLocation = databasePath;
                    PavementMarkingToolsCore.Properties.Settings.Default.Save();

                    // If the browsed path does not exist either, Instance returns null.
                    if (!System.IO.File.Exists(databasePath)){//database path does not exist
                        databasePath = PayItemDBUtility.BrowseForDbPath("Payitem Database");
                        if (!System.IO.File.Exists(databasePath))
                            return null;
                    }
                    // Deserialization errors propagate to the caller and leave the cached instance
                    // null.
                    using (System.IO.TextReader reader = new System.IO.StreamReader(databasePath)) {
                        System.Xml.Serialization.XmlSerializer deserializer = new System.Xml.Serialization.XmlSerializer(typeof(PayitemDatabase));
                        payitemDatabase = (PayitemDatabase)deserializer.Deserialize(reader);
                    }
                }

                return payitemDatabase;
            }
        }

        #endregion

        [XmlElement("Category")]
        public List<Category> Categories { get; set; }

        #region GetPayItem Methods

        /// <summary>
        /// Checks this category's own pay items first, then recurses into the subcategories in
        /// order, and returns the first hit. Both fields are trimmed and lower-cased before
        /// comparing, so " AB1 " matches "ab1".
        /// </summary>
        private PayItem GetPayItem(Category category, string payItemNumber, string payItemDescription) {
            foreach (PayItem payitem in category.PayItems) {
                if (payitem.attributes.Id.ToLower().Trim().Equals(payItemNumber.ToLower().Trim()) &&
                    payitem.attributes.Description.ToLower().Trim().Equals(payItemDescription.ToLower().Trim()))
                    return payitem;
            }
            foreach (Category cat in category.Categories) {
                PayItem pitem = GetPayItem(cat, payItemNumber, payItemDescription);
                if (pitem != null) return pitem;
            }
            return null;
        }

        /// <summary>
        /// Searches the top-level categories in document order; returns null when no pay item has
        /// both that Id and that description.
        /// </summary>
        public PayItem GetPayItem(string payItemNumber, string payItemDescription) {
            foreach (Category category in Categories) {
                PayItem item = GetPayItem(category, payItemNumber, payItemDescription);
                if (item != null) return item;
            }
            return null;
        }

        /// <summary>
        /// Same depth-first order as above but matches on Id only, so the first item with that Id
        /// wins even if several share it.
        /// </summary>
        private PayItem GetPayItem(Category category, string payItemNumber) {
            foreach (PayItem payitem in category.PayItems) {
                if (payitem.attributes.Id.ToLower().Trim().Equals(payItemNumber.ToLower().Trim()))
                    return payitem;
            }
            foreach (Category cat in category.Categories) {
                PayItem pitem = GetPayItem(cat, payItemNumber);
                if (pitem != null) return pitem;
            }
            return null;
        }

        public PayItem GetPayItem(string payItemNumber) {
            foreach (Category category in Categories) {
                PayItem item = GetPayItem(category, payItemNumber);
                if (item != null) return item;
            }
            return null;
        }
        #endregion

        /// <summary>
        /// Returns the pay items of the first "Pavement Markers" subcategory under a top-level
        /// "Pavement Markings" category; both titles must match exactly, including case. The list
        /// is the database's own, so changing it changes the loaded data. An empty new list means
        /// no such category was found.
        /// </summary>
        public List<PayItem> GetMarkers() {
            foreach (Category category in Categories){
                if(string.Equals(category.Title, "Pavement Markings")){
                    foreach (Category cat in category.Categories){
                        if (string.Equals(cat.Title, "Pavement Markers")){
                            return cat.PayItems;
                        }
                    }
                }
            }
            return new List<PayItem>();
        }
    }

    public class Category {
        [XmlAttribute]
        public string Title { get; set; }
        [XmlAttribute]
        public string Icon { get; set; }
        [XmlAttribute]
        public string Description { get; set; }
        [XmlElement("Category")]
        public List<Category> Categories { get; set; }
        [XmlElement("PayItem")]
        public List<PayItem> PayItems { get; set; }
    }

    public class PayItem {
        [XmlAttribute]
        public string Icon { get; set; }
        [XmlElement("Attributes")]
        public Attributes attributes { get; set; }

        public string Description {
            get {
                if (attributes == null)
                    return string.Empty;
                else
                    return attributes.Description;
            }
        }
        /// <summary>
        /// Display text for the item; it reads attributes directly, without the null check that
        /// Description makes.
        /// </summary>
        override public string ToString() {
            return this.attributes.Description;
        }
    }

    /// <summary>
    /// Shows as an empty string wherever ToString supplies display text.
    /// </summary>
    public class NonePayItem : PayItem {
        public override string ToString() {
            return string.Empty;
        }
    }
}
