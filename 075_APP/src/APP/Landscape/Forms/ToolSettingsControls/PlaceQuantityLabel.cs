/*
 * Lets the user pick a quantity label from a combo box filled from XML nodes, and reports the
 * chosen label's name, library and cell name. SetQuantityLabelNodes must run first: it stores the
 * node list and adds one combo item per node in the same order, so the combo's selected index also
 * indexes the node list. Each getter reads one attribute of the selected node and falls back to a
 * fixed default. Changing the selection asks the parent form to start the place-quantity-label
 * command.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Xml;
using BRIVABEX.Helpers;

namespace APP.Landscape.Forms.ToolSettingsControls
{
    internal class PlaceQuantityLabel : UserControl
    {
        private string DefaultLabelName = "Quantity Label";
        private string DefaultLabelLibrary = "Landscape";
        private string DefaultLabelCellName = "LSQuantityNote";

        private XmlNodeList QuantityLabelNodes = null;

        private ComboBox cboQuantityLabels;
        private Container components = null;

        internal PlaceQuantityLabel()
        {
            InitializeComponent();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.cboQuantityLabels = new ComboBox();
            this.SuspendLayout();
            // 
            // cboQuantityLabels
            // 
            this.cboQuantityLabels.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left)
                        | AnchorStyles.Right)));
            this.cboQuantityLabels.FormattingEnabled = true;
            this.cboQuantityLabels.Location = new Point(3, 3);
            this.cboQuantityLabels.Name = "cboQuantityLabels";
            this.cboQuantityLabels.Size = new Size(249, 21);
            this.cboQuantityLabels.TabIndex = 0;
            this.cboQuantityLabels.SelectedIndexChanged += new EventHandler(this.cboQuantityLabels_SelectedIndexChanged);
            // 
            // PlaceQuantityLabel
            // 
            this.Controls.Add(this.cboQuantityLabels);
            this.Name = "PlaceQuantityLabel";
            this.Size = new Size(255, 28);
            this.ResumeLayout(false);
        }

        /// <summary>
        /// Expects a non-null list. With an empty list, one default item is shown while the stored
        /// list stays empty, so every getter returns its default. Selecting index 0 can raise
        /// SelectedIndexChanged, which the handler passes to the parent form.
        /// </summary>
        internal void SetQuantityLabelNodes(XmlNodeList quantity_label_nodes)
        {
            cboQuantityLabels.Items.Clear();
            QuantityLabelNodes = quantity_label_nodes;

            if (QuantityLabelNodes.Count > 0)
            {
                string name;

                foreach (XmlNode node in quantity_label_nodes)
                {
                    name = XmlHelper.GetAttributeValue(node, "name");
                    cboQuantityLabels.Items.Add(name);
                } //foreach
            } //if
            else
            {
                cboQuantityLabels.Items.Add(DefaultLabelName);
            } //else

            cboQuantityLabels.SelectedIndex = 0;

            return;
        }

        internal string GetActiveLabelName()
        {
            string label_name = "";
            try
            {
                if (QuantityLabelNodes.Count > 0)
                {
                    XmlNode node = QuantityLabelNodes[cboQuantityLabels.SelectedIndex];
                    label_name = XmlHelper.GetAttributeValue(node, "name");
                }
            }
            catch { }

            // An attribute that is missing or empty, for example name="", yields "Quantity Label".
            if (label_name == "")
            {
                label_name = DefaultLabelName;
            }

            return label_name;
        }

        internal string GetActiveLabelLibrary()
        {
            string label_library = "";
            try
            {
                if (QuantityLabelNodes.Count > 0)
                {
                    XmlNode node = QuantityLabelNodes[cboQuantityLabels.SelectedIndex];
                    label_library = XmlHelper.GetAttributeValue(node, "library");
                }
            }
            catch { }

            if (label_library == "")
            {
                label_library = DefaultLabelLibrary;
            }

            return label_library;

        }

        /// <summary>
        /// Unlike the other getters, this has no Count check, so an empty list relies on the catch
        /// or the empty-string check to reach the default.
        /// </summary>
        internal string GetActiveLabelCellName()
        {
            string label_cell_name = "";
            try
            {
                XmlNode node = QuantityLabelNodes[cboQuantityLabels.SelectedIndex];
                label_cell_name = XmlHelper.GetAttributeValue(node, "cellname");
            }
            catch { }

            if (label_cell_name == "")
            {
                label_cell_name = DefaultLabelCellName;
            }

            return label_cell_name;

        }

        private void cboQuantityLabels_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The parent form is assumed to be a ToolSettingsForm. Its suspend flag stops
            // programmatic selection changes from starting the command.
            if (((ToolSettingsForm)(this.ParentForm)).SuspendEventHandling == true)
                return;

            ((ToolSettingsForm)(this.ParentForm)).InitiateCommand("PLACE_QUANTITY_LABEL");
        }
    }
}
