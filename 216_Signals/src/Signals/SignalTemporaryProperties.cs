/*
 * Holds the values being edited for one signal item before they are stored, plus the pay item
 * record used inside saved patterns. IsValid checks the required fields in a fixed order and
 * reports only the first problem in an error box.
 */
using System;
using System.Collections.Generic;

namespace Signals
{
    public class SignalTemporaryProperties
    {
        public PayItemType PayItemType { get; set; }
        public String AssemblyName { get; set; }
        public String ConstructionRemarks { get; set; }
        public String DesignNotes { get; set; }
        public String Category { get; set; }
        public String SubCategory { get; set; }
        public String AlignmentName { get; set; }
        public String PayItemDescription { get; set; }
        public String PayItemNumber { get; set; }
        public int QuantityFactor { get; set; }
        public double ExtraLength { get; set; }
        public string CellName { get; set; }
        public double RotationAngle { get; set; }
        /// <summary>
        /// IsValid does not check this list, so an empty one passes.
        /// </summary>
        public List<SignalPayItem> PayItems = new List<SignalPayItem>();
        /// <summary>
        /// Checks run in this order: type, description, cell name, number, then quantity factor.
        /// The first failure shows its message and returns false. A description of only spaces
        /// passes, since only null or empty is rejected, and an object left with QuantityFactor at
        /// its default 0 fails the last check.
        /// </summary>
        public bool IsValid() {
            if ( this.PayItemType == PayItemType.Invalid)
            {
                System.Windows.Forms.MessageBox.Show("Type not defined", "Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand);
                return false;
            }
            if (String.IsNullOrEmpty(PayItemDescription))
            {
                System.Windows.Forms.MessageBox.Show("PayItem Description not defined", "Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand);
                return false;
            }
            if (String.IsNullOrEmpty(CellName))
            {
                System.Windows.Forms.MessageBox.Show("Cell Name not defined", "Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand);
                return false;
            }
            if (String.IsNullOrEmpty(PayItemNumber))
            {
                System.Windows.Forms.MessageBox.Show("PayItem Number not defined", "Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand);
                return false;
            }
            if (QuantityFactor < 1)
            {
                System.Windows.Forms.MessageBox.Show("Quantity Factor must be >= 1", "Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand);
                return false;
            }
            return true;
        }
    }
    /// <summary>
    /// One pay item as stored in a SignalPattern; each property is written as a child element of
    /// the same name.
    /// </summary>
    public class SignalPayItem
    {
        [System.Xml.Serialization.XmlElement("QuantityFactor")]
        public int QuantityFactor { get; set; }
        [System.Xml.Serialization.XmlElement("PayItemNumber")]
        public string PayItemNumber { get; set; }
        [System.Xml.Serialization.XmlElement("PayItemDescription")]
        public string PayItemDescription { get; set; }
        [System.Xml.Serialization.XmlElement("ExtraLength")]
        public double ExtraLength { get; set; }
    }

}
