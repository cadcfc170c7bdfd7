/*
 * Reads the pay item catalogue from an XML file into a tree of categories and pay items, and looks
 * items up in it. PayitemDatabase.Instance finds the file by trying the saved user setting, then a
 * path under an organization root from OrganizationUtility, then a file dialog. It deserializes
 * the file once and caches the result in a static field. GetPayItem walks the category tree depth
 * first, and GetMarkers follows a fixed three-level title path.
 */
using System.Collections.Generic;
using System.Xml;
using System.Xml.Serialization;
using System.Xml.Xsl;
using System.Xml.Schema;
using System;
using System.IO;


using System.ComponentModel;


namespace PavementMarkingTool
{
    /// <summary>
    /// Unlike the AECObjects entry, every value here is read from a child element, because no
    /// property carries XmlAttribute.
    /// </summary>
    public class Adhoc
    {
        public string Name { get; set; }

        public string Type { get; set; }

        public string sType { get; set; }

        public string Locked { get; set; }

        public string Value { get; set; }
    }

    public class Adhocs
    {
        [XmlElement("Adhoc")]
        public List<Adhoc> adhoc { get; set; }

    }

    public class Attributes
    {
        public string Id { get; set; }

        public string Description { get; set; }

        public string Layer { get; set; }

        public string Block { get; set; }

        public string ComputeMethod { get; set; }

        public string ComputeMethodType { get; set; }

        public string Design { get; set; }

        /// <summary>
        /// Serialized as an Adhocs element that wraps one Adhoc element per entry.
        /// </summary>
        [XmlArray("Adhocs")]
        [XmlArrayItem("Adhoc")]
        public Adhoc[] adhoc { get; set; }

        public string QuantityFactor { get; set; }
    }


    /// <summary>
    /// Category and PayItem elements sit directly under a category with no wrapper element, so the
    /// tree can nest to any depth.
    /// </summary>
    public class Category
    {
        [XmlAttribute()]
        public string Title { get; set; }

        [XmlAttribute()]
        public string Icon { get; set; }

        [XmlAttribute()]
        public string Description { get; set; }

        [XmlElement("Category")]
        public List<Category> Categories { get; set; }
        [XmlElement("PayItem")]
        public List<PayItem> PayItems { get; set; }
    }
    public class PayItem
    {
        [XmlElement("Attributes")]
        public Attributes attributes { get; set; }
        [XmlAttribute]
        public string Icon { get; set; }
        
        /// <summary>
        /// Yields an empty string when no Attributes element was read.
        /// </summary>
        public string Description { get { return attributes == null ? 
                    string.Empty : attributes.Description; } }

        public override string ToString()
        {
            return attributes.Description;
        }
    }
    /// <summary>
    /// ToString yields an empty string, but the type keeps the PayItem shape.
    /// </summary>
    public class NonePayItem : PayItem
    {
        public override string ToString()
        {
            return string.Empty;
        }
    }

    [Serializable]
    [XmlRoot("PayitemDatabase")]
    public class PayitemDatabase
    {
        /// <summary>
        /// Filled by Instance on the first successful load. It stays null while no file is found,
        /// so each later access searches again.
        /// </summary>
        static PayitemDatabase payitemDatabase;

        public static PayitemDatabase Instance
        {
            get
            {
                if (payitemDatabase == null)
                {
                    string payItemDatabaseLocation = GetPayItemDatabaseLocation();

                    // If the found path does not exist, the user is asked to pick a file.
                    // Cancelling gives an empty path, so File.Exists fails and null is returned
                    // without caching.
                    if (!File.Exists(payItemDatabaseLocation))
                    {
                        payItemDatabaseLocation = BrowseForDbPath();
                        if (!File.Exists(payItemDatabaseLocation))
                            return null;
                    }

                    using (TextReader tr = new StreamReader(payItemDatabaseLocation))
                    {
                        XmlSerializer sr = new XmlSerializer(typeof(PayitemDatabase));
                        payitemDatabase = (PayitemDatabase)sr.Deserialize(tr);
                    }
                }

                return payitemDatabase;
            }
        }
        /// <summary>
        /// Returns the saved setting when it names an existing file. Otherwise it clears the
        /// setting and tries the organization path, saving that path as the new setting only if the
        /// file exists. If both fail, it returns the stale value read at the start, which the
        /// caller's File.Exists check rejects.
        /// </summary>
        static string GetPayItemDatabaseLocation()
        {
            string payItemDatabaseLocation = Properties.Settings.Default.userPayItemDatabaseLocation;
            if (File.Exists(payItemDatabaseLocation))
                return payItemDatabaseLocation;

            Properties.Settings.Default.userPayItemDatabaseLocation = string.Empty;
            Properties.Settings.Default.Save();

            string organization = OrganizationUtility.PELTELINOrganization();
            if (string.IsNullOrEmpty(organization))
            {
                Active.InfoMessage("Unable to find registry key,  PELTELIN_ORGANIZATION");
                return payItemDatabaseLocation;
            }


            // The organization root comes from the environment variable or the registry. For
            // example, a root of D:\Org gives D:\Org\PELTELIN\StandardsData\payitemdb.xml.
            string payItemDatabaseLocationNew = System.IO.Path.Combine(organization, @"PELTELIN\StandardsData\payitemdb.xml");
            if (File.Exists(payItemDatabaseLocationNew))
            {
                payItemDatabaseLocation = payItemDatabaseLocationNew;
                Properties.Settings.Default.userPayItemDatabaseLocation = payItemDatabaseLocation;
                Properties.Settings.Default.Save();
            }

            return payItemDatabaseLocation;
        }
        /// <summary>
        /// Shows a modal single-file dialog filtered to XML. Returns the chosen file name, or an
        /// empty string for any result other than OK.
        /// </summary>
        static string BrowseForDbPath()
        {
            System.Windows.Forms.OpenFileDialog openFileDlg = 
                new System.Windows.Forms.OpenFileDialog();
            openFileDlg.Filter = "Xml file (*.xml)|*.xml|All files (*.*)|*.*";
            openFileDlg.Multiselect = false;
            openFileDlg.Title = "Payitem Database";
            System.Windows.Forms.DialogResult result = openFileDlg.ShowDialog();
            if (result == System.Windows.Forms.DialogResult.OK)
                return openFileDlg.FileName;
            return string.Empty;
        }
        [XmlElement("Category")]
        public List<Category> Categories { get; set; }

        /// <summary>
        /// Searches depth first, checking a category's own items before any subcategory, so with
        /// duplicates the first match in document order wins. The Id and the description must both
        /// match exactly, with case counting.
        /// </summary>
        private PayItem GetPayItem(Category category, string payItemNumber, string payItemDescription)
        {
            foreach (PayItem payItem in category.PayItems)
            {
                if(string.Equals(payItem.attributes.Id,payItemNumber) && 
                    string.Equals(payItem.attributes.Description,payItemDescription))
                    return payItem;
            }

            foreach(Category subCategory in category.Categories)
            {
                PayItem payItem = GetPayItem(subCategory, payItemNumber, payItemDescription);
                if(payItem !=  null)
                    return payItem;
            }

            return null;
        }
        /// <summary>
        /// Searches each top-level category in order and returns null when no item matches both
        /// values.
        /// </summary>
        public PayItem GetPayItem(string payItemNumber,string payItemDescription)
        {
            foreach (Category category in Categories)
            {
                PayItem payItem = GetPayItem(category, payItemNumber, payItemDescription);
                if (payItem != null)
                    return payItem;
            }
            return null;
        }

        /// <summary>
        /// Follows Pavement Markings, then Pavement Markers, then the first subcategory whose title
        /// contains Effective. It returns that category's own list rather than a copy, and returns
        /// a new empty list when any step is not found.
        /// </summary>
        public List<PayItem> GetMarkers()
        {
            foreach (Category category in Categories)
            {
                if (string.Equals(category.Title, "Pavement Markings"))
                {
                    foreach (Category subCategory in category.Categories)
                    {
                        if (string.Equals(subCategory.Title, "Pavement Markers"))
                        {
                            foreach (Category effCategory in subCategory.Categories)
                            {
                                if (effCategory.Title.Contains("Effective"))
                                    return effCategory.PayItems;
                            }
                        }
                    }
                }
            }

            return new List<PayItem>();
        }
    }
    class OrganizationUtility
    {
        /// <summary>
        /// The environment variable takes priority over the registry, so the local machine registry
        /// value is read only when the variable is absent. An empty string means neither source
        /// gave a root.
        /// </summary>
        public static string PELTELINOrganization()
        {
            string organization = System.Environment.GetEnvironmentVariable("PELTELIN2023.C3D.PROJECTS");
            if (organization != null)
                return organization;

            Microsoft.Win32.RegistryKey hklm = Microsoft.Win32.Registry.LocalMachine;
            Microsoft.Win32.RegistryKey peltelinKey = hklm.OpenSubKey(@"Software\PELTELIN\PELTELIN2023.C3D");
            if (peltelinKey == null)
                return string.Empty;

            organization = peltelinKey.GetValue("PELTELIN2023.C3D.PROJECTS") as string;
            if (string.IsNullOrEmpty(organization))
                return string.Empty;

            return organization;
        }
    }
}
