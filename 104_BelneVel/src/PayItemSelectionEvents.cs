/*
 * Edits the extra pay item list of the current post, PeltelinSigns.CurAssembly.Post. AppendPayItem
 * shows the AppendPayItem dialog modally and, on OK, checks the entered number against the post's
 * PayName and each existing entry, asking the user before it adds a duplicate. RemovePayItem
 * deletes an entry by its position.
 */
using System;
using System.Windows;
using BelneVel.Forms;

namespace SignsCommon
{
    internal class PayItemSelectionEvents
    {
        /// <summary>
        /// The index must lie within PayItems, or RemoveAt throws.
        /// </summary>
        public static void RemovePayItem(int index)
        {
            PeltelinSigns.CurAssembly.Post.PayItems.RemoveAt(index);
        }

        private static bool IsDuplicatePayItemNumber(string payItemNumber)
        {
            // The entry is also compared with the post's own PayName, so entering that value
            // triggers the duplicate prompt; the comparison is ordinal and case-sensitive.
            if (string.Equals(payItemNumber, PeltelinSigns.CurAssembly.Post.PayName))
            {
                return true; 
            }
            foreach (var entry in PeltelinSigns.CurAssembly.Post.PayItems)
            {
                var e = entry;
                if (string.Equals(e.PayItemNumber, payItemNumber))
                {
                    return true;
                }
            }
            return false;
        }

        public static void AppendPayItem()
        {
            AppendPayItem appendPayItem = new AppendPayItem();
            appendPayItem.ShowDialog();
            // DialogResult is a nullable bool, so only an explicit true goes on; Cancel or closing
            // the window leaves the list unchanged.
            if (appendPayItem.DialogResult == true)
            {
                if (IsDuplicatePayItemNumber(appendPayItem.PayItemName))
                {
                    // Answering No abandons the add, and Yes appends a second entry with the same
                    // number.
                    if (System.Windows.Forms.DialogResult.No == System.Windows.Forms.MessageBox.Show(string.Format("PayItem Number {0} already exists for this post.  Continue?", appendPayItem.PayItemName), "Append Pay Item", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question))
                        return;
                }
                var newPayItem = new PayItemEntry
                {
                    PayItemNumber = appendPayItem.PayItemName,
                    PayItemDescription = appendPayItem.PayItemDescription
                };
                PeltelinSigns.CurAssembly.Post.PayItems.Add(newPayItem);
            }
        }
    }
}
