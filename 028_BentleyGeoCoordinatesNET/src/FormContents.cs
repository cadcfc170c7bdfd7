/*
 * Builds dialog contents in code, and adds helpers for the selection tree and the list view.
 * PropertiesFormContents and GroupPropertiesFormContents each take a host form, lay out their
 * controls at fixed sizes and positions, and set the form's accept and cancel buttons. The caller
 * shows the form and, for a group, reads Name and Description after OK. LibrarySelectionControl
 * reads the favorites files into roots of its tree, adds the library root after them, and opens
 * the host's datum or ellipsoid editor. ListViewSorter marks the sorted column's header with an
 * arrow.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Bentley.ECObjects.Instance;

namespace Bentley.GeoCoordinatesNET
{
    // Fills a host form with a coordinate system's properties (editable when asked) and OK/Cancel buttons.
    internal class PropertiesFormContents
    {
        private readonly GCSPropertyPane m_propertyPane;

        /// <summary>
        /// The showDatums and showEllipsoids flags are handed to the property model, which decides
        /// what the pane lists.
        /// </summary>
        internal PropertiesFormContents(Form form, BaseGCS gcs, bool editable, bool showDatums, bool showEllipsoids)
        {
            GCSECObjectModel model = new GCSECObjectModel(editable, showDatums, showEllipsoids);
            m_propertyPane = new GCSPropertyPane(null, model, "GCSProperties");
            m_propertyPane.Dock = DockStyle.Fill;
            // The coordinate system is set only after the pane exists, so the pane shows gcs from
            // the start.
            m_propertyPane.CoordSys = gcs;

            form.Text = gcs.Name;
            // The fixed OK and Cancel positions, at x = 226 and x = 307 within the 40-pixel bottom
            // panel, assume this 400 by 310 size.
            form.Size = new Size(400, 310);
            Panel bottomPanel = new Panel { Dock = DockStyle.Bottom, Height = 40 };
            // The OK button is always present. Its DialogResult closes the form with OK and no
            // handler.
            Button okButton = new Button { Text = GeoCoordinateLocalization.GetLocalizedString("Ok"), DialogResult = DialogResult.OK, Location = new Point(226, 8) };
            bottomPanel.Controls.Add(okButton);
            // A read-only view gets only OK, so the form then has no CancelButton.
            if (editable)
            {
                Button cancelButton = new Button { Text = GeoCoordinateLocalization.GetLocalizedString("Cancel"), DialogResult = DialogResult.Cancel, Location = new Point(307, 8) };
                bottomPanel.Controls.Add(cancelButton);
                form.CancelButton = cancelButton;
            }
            form.AcceptButton = okButton;
            // The fill pane is added before the bottom panel. Docking then lays out the bottom
            // panel first, and the pane fills only the space above it.
            form.Controls.Add(m_propertyPane);
            form.Controls.Add(bottomPanel);
        }

        /// <summary>
        /// Exposed so the caller can read the edited coordinate system back after the dialog
        /// closes.
        /// </summary>
        internal GCSPropertyPane PropertyPane
        {
            get { return m_propertyPane; }
        }
    }

    // Fills a host form with a new group's name and description and OK/Cancel buttons; after OK they are read back.
    internal class GroupPropertiesFormContents
    {
        private readonly TextBox m_nameBox;
        private readonly TextBox m_descriptionBox;

        internal GroupPropertiesFormContents(Form form)
        {
            form.Text = GeoCoordinateLocalization.GetLocalizedString("NewGroup");
            // The controls use absolute positions sized for a 360 by 170 form. The boxes start at
            // x = 110 so the labels fit to their left.
            form.Size = new Size(360, 170);
            Label nameLabel = new Label { Text = GeoCoordinateLocalization.GetLocalizedString("KeyName"), Location = new Point(8, 12), AutoSize = true };
            m_nameBox = new TextBox { Location = new Point(110, 8), Width = 220 };
            Label descriptionLabel = new Label { Text = GeoCoordinateLocalization.GetLocalizedString("Description"), Location = new Point(8, 44), AutoSize = true };
            m_descriptionBox = new TextBox { Location = new Point(110, 40), Width = 220 };
            Button okButton = new Button { Text = GeoCoordinateLocalization.GetLocalizedString("Ok"), DialogResult = DialogResult.OK, Location = new Point(174, 90) };
            Button cancelButton = new Button { Text = GeoCoordinateLocalization.GetLocalizedString("Cancel"), DialogResult = DialogResult.Cancel, Location = new Point(255, 90) };
            // Adding all the controls in one AddRange call keeps their tab order as listed: name,
            // description, OK, Cancel.
            form.Controls.AddRange(new Control[] { nameLabel, m_nameBox, descriptionLabel, m_descriptionBox, okButton, cancelButton });
            form.AcceptButton = okButton;
            form.CancelButton = cancelButton;
        }

        /// <summary>
        /// Returns the box text as typed, untrimmed and possibly empty. Validating it is left to
        /// the caller.
        /// </summary>
        internal string Name
        {
            get { return m_nameBox.Text; }
        }

        internal string Description
        {
            get { return m_descriptionBox.Text; }
        }
    }

    public partial class LibrarySelectionControl
    {
        // The favorites files first (the first one created when missing and asked to), each a root of the tree,
        // then the coordinate system library.
        private void ReadOrganizationFiles(string favoritesFileList, bool createFavoritesIfNeeded, bool allowOrganizationModification, bool allowUserLibraryModification)
        {
            // Entries are separated by semicolons, and empty entries are dropped; for example,
            // "a.xml;;b.xml" yields two files. A null list yields none, so only the library root
            // is added.
            string[] files = (favoritesFileList ?? string.Empty).Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
            for (int i = 0; i < files.Length; i++)
            {
                string file = files[i].Trim();
                // Only the first entry can be created, and only that entry is flagged as
                // favorites, through 0 == i.
                if (0 == i && createFavoritesIfNeeded && !System.IO.File.Exists(file))
                    CreateFavoritesFile(file);
                // A missing file is skipped. It still uses up its index, so a missing first file
                // means no root is flagged as favorites.
                if (!System.IO.File.Exists(file))
                    continue;
                try
                {
                    // The FileTreeNode constructor reads and deserializes the file. If that
                    // throws, the root is not added.
                    m_treeView.Nodes.Add(new FileTreeNode(file, m_ecObjectModel.OrganizationClass, m_contextMenu, m_gcsFilter, 0 == i, allowOrganizationModification));
                }
                catch (Exception)
                {
                    // an unreadable organization file is left out
                }
            }
            // The library root always comes last. IntPtr.Zero marks it as the coordinate system
            // library, which the tree never allows to be modified.
            m_treeView.Nodes.Add(new FileTreeNode(GeoCoordinateLocalization.GetLocalizedString("Library"), IntPtr.Zero, m_contextMenu, m_gcsFilter, allowUserLibraryModification));
        }

        private void EditDatumsClickEvent(Object sender, EventArgs eventArgs)
        {
            ShowLibraryEditor(true);
        }

        private void EditEllipsoidsClickEvent(Object sender, EventArgs eventArgs)
        {
            ShowLibraryEditor(false);
        }

        // The host's datum or ellipsoid editor, when its form provider has one.
        private void ShowLibraryEditor(bool datums)
        {
            // Only a provider that implements IHostFormProvider2 supplies these editors; otherwise
            // the click does nothing.
            IHostFormProvider2 provider = m_gcsSelectionPanel.HostFormProvider as IHostFormProvider2;
            if (null == provider)
                return;
            // The using disposes the host's form once the modal call returns.
            using (Form form = datums ? provider.GetEditDatumsForm() : provider.GetEditEllipsoidsForm())
            {
                form.Text = GeoCoordinateLocalization.GetLocalizedString(datums ? "EditDatums" : "EditEllipsoids");
                provider.ShowModal(form);
            }
        }
    }

    public partial class ListViewSorter
    {
        // Marks the sorted column's header with an arrow (the header's own text is kept in its Tag).
        private void ShowHeaderIcon(int column, SortOrder order)
        {
            // An out-of-range column, such as -1, is ignored.
            if (column < 0 || column >= m_list.Columns.Count)
                return;
            ColumnHeader header = m_list.Columns[column];
            // On its first call the header's own text is saved in Tag. Later sorts rebuild from
            // Tag, so "Name" becomes "Name ▲" and then "Name ▼", never "Name ▲ ▼".
            string text = header.Tag as string;
            if (null == text)
            {
                text = header.Text;
                header.Tag = text;
            }
            // Any order other than Ascending or Descending restores the plain text.
            header.Text = SortOrder.Ascending == order ? text + " \u25B2" : SortOrder.Descending == order ? text + " \u25BC" : text;
        }
    }
}
