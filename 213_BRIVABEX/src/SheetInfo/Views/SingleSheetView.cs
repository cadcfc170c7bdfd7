using System;
using System.Drawing;
using System.Windows.Forms;
using System.Xml;
using BRIVABEX.Helpers;

namespace BRIVABEX
{
    /// <summary>
    /// The navigator's Sheet tab (declared nowhere; written from its callers: SheetNavigator, ApplicationMessages,
    /// LaunchProcess and AddEngineeringRecord): the sheets of the active design file (its DgnMetadata, asked of the host
    /// as LoadDgnMetadataAllModels and read by SheetInfo.LoadDgnMetadataDocument), listed by sheet number, and the chosen
    /// sheet's fields. GetSheetNodeWrapper wraps the chosen sheet's node for the child forms that change it (they hand
    /// the whole DgnMetaData back to the host and call RefreshCurrentSheet). The view keeps no edits of its own:
    /// SaveChanges has nothing to save (NO_CHANGES); CANCEL is the answer that stops the navigator's tab change.
    /// </summary>
    internal class SingleSheetView : UserControl
    {
        internal readonly int NO_CHANGES = 0;
        internal readonly int SAVED = 1;
        internal readonly int CANCEL = 2;

        private Application App;
        internal XmlDocument DgnMetaData;
        internal ComboBox cboSheets;
        internal DataGridView gridFields;

        internal SingleSheetView(Application app)
        {
            App = app;
            cboSheets = new ComboBox();
            gridFields = new DataGridView();
            SuspendLayout();
            cboSheets.DropDownStyle = ComboBoxStyle.DropDownList;
            cboSheets.Location = new Point(8, 8);
            cboSheets.Size = new Size(300, 21);
            cboSheets.Name = "cboSheets";
            cboSheets.SelectedIndexChanged += new EventHandler(cboSheets_SelectedIndexChanged);
            gridFields.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            gridFields.Location = new Point(8, 36);
            gridFields.Size = new Size(500, 300);
            gridFields.Name = "gridFields";
            gridFields.ReadOnly = true;
            gridFields.AllowUserToAddRows = false;
            gridFields.Columns.Add("Field", "Field");
            gridFields.Columns.Add("Value", "Value");
            Controls.Add(cboSheets);
            Controls.Add(gridFields);
            Name = "SingleSheetView";
            Size = new Size(516, 344);
            ResumeLayout(false);
        }

        private XmlNodeList SheetNodes
        {
            get { return DgnMetaData == null ? null : DgnMetaData.SelectNodes("/DgnMetadata/SheetMetadata"); }
        }

        /// <summary>Reads the active design file's sheets from the host (keep_selection keeps the chosen sheet).</summary>
        internal void LoadSheets(bool keep_selection = false)
        {
            string selected = keep_selection ? cboSheets.Text : "";
            string xml = App.SendMessage("LoadDgnMetadataAllModels");
            DgnMetaData = xml == "" ? null : App.SheetInfo.LoadDgnMetadataDocument(xml);
            cboSheets.Items.Clear();
            XmlNodeList sheets = SheetNodes;
            if (sheets != null)
                foreach (XmlNode sheet in sheets) cboSheets.Items.Add(XmlHelper.GetInnerText(sheet, "./SheetNumber"));
            int index = cboSheets.Items.IndexOf(selected);
            if (index < 0 && cboSheets.Items.Count > 0) index = 0;
            cboSheets.SelectedIndex = index;
            if (index < 0) gridFields.Rows.Clear();
        }

        internal void ClearAll()
        {
            DgnMetaData = null;
            cboSheets.Items.Clear();
            gridFields.Rows.Clear();
        }

        internal void RefreshCurrentSheet()
        {
            LoadSheets(true);
        }

        internal int SaveChanges()
        {
            return NO_CHANGES;
        }

        internal void RefreshInterface()
        {
            cboSheets_SelectedIndexChanged(this, EventArgs.Empty);
        }

        /// <summary>The chosen sheet's node wrapped for changing it, or null without one.</summary>
        internal SheetInfo.XmlWrappers.DgnMetadata.SheetNodeWrapper GetSheetNodeWrapper()
        {
            XmlNodeList sheets = SheetNodes;
            if (sheets == null || cboSheets.SelectedIndex < 0 || cboSheets.SelectedIndex >= sheets.Count) return null;
            return new SheetInfo.XmlWrappers.DgnMetadata.SheetNodeWrapper(App, sheets[cboSheets.SelectedIndex]);
        }

        private void cboSheets_SelectedIndexChanged(object sender, EventArgs e)
        {
            gridFields.Rows.Clear();
            XmlNodeList sheets = SheetNodes;
            if (sheets == null || cboSheets.SelectedIndex < 0 || cboSheets.SelectedIndex >= sheets.Count) return;
            foreach (XmlNode field in sheets[cboSheets.SelectedIndex].ChildNodes)
                if (field.NodeType == XmlNodeType.Element) gridFields.Rows.Add(field.Name, field.InnerText);
        }
    }
}
