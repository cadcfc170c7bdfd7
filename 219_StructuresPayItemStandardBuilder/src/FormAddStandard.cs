using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace StructuresPayItemStandardBuilder
{
    /// <summary>
    /// Picks a bridge and one or more standards ("number: description" from the mapping workbook)
    /// to add to it. MainForm reads comboBoxBridge.Text and listBoxAddStandard.SelectedItems after OK.
    /// </summary>
    public partial class FormAddStandard : Form
    {
        public FormAddStandard(SortedDictionary<string, List<PayItem>> bridgeList, List<string> standardNumberDescriptionList)
        {
            InitializeComponent();
            foreach (string bridgeNumber in bridgeList.Keys)
            {
                comboBoxBridge.Items.Add(bridgeNumber);
            }
            foreach (string standard in standardNumberDescriptionList)
            {
                listBoxAddStandard.Items.Add(standard);
            }
        }
    }
}
