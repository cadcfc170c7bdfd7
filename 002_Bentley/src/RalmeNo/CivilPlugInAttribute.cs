using System;

namespace Bentley.RalmeNo
    {
    /// <summary>
    /// Describes a plug-in class.
    /// </summary>
    [AttributeUsage (AttributeTargets.Class, Inherited = false, AllowMultiple = false)]
    public class CivilPlugInAttribute : Attribute
        {
        /// <summary>
        /// "ALL" is the sentinel value that DiscoverPlugIns accepts for any active product.
        /// </summary>
        private string m_productName = "ALL";
        /// <summary>
        /// Gets or sets the product name activation condition.  This property will only
        /// have an effect if the plugin has been assigned an 'active product'.  All Civil
        /// plugins should have their active product set upon startup.
        /// </summary>
        /// <value>
        /// The name of the product for which plugin will be loaded.
        /// </value>
        public string ProductName
            {
            get { return m_productName; }
            set { m_productName = value; }
            }
        }
    }
