using System;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.ConstrainedExecution;
using System.Runtime.ExceptionServices;
using System.Runtime.Versioning;
using System.Security.Permissions;
using System.Windows.Forms;
using Bentley.ECObjects.IO;
using Bentley.ECObjects.Property;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.XML;
using Bentley.Exceptions;
using Bentley.GeoCoordinates;
using Bentley.GeoCoordinatesNET;

namespace Bentley.GeoCoordinatesNET
{
/// <summary>
/// The default provider of the forms used for showing and editing GCS data
/// </summary>
public class DefaultHostFormProvider : IHostFormProvider2
{
    /// <summary>
    /// Returns a form for doing a GCS edit properties.
    /// </summary>
    public virtual Form GetEditPropertiesForm()
    {
        // Each form is returned empty; a host provider overrides these to supply real content, and
        // each call creates a new instance that the caller owns.
        return new Form();
    }

    /// <summary>
    /// Returns a form for doing a GCS show properties.
    /// </summary>
    public virtual Form GetShowPropertiesForm()
    {
        return new Form();
    }

    /// <summary>
    /// Returns a form for doing a Group edit/show properties.
    /// </summary>
    public virtual Form GetGroupPropertiesForm()
    {
        return new Form();
    }

    /// <summary>
    /// Returns a form for doing an datum list edit .
    /// </summary>
    public virtual Form GetEditDatumsForm()
    {
        return new Form();
    }

    /// <summary>
    /// Returns a form for doing a datum edit.
    /// </summary>
    public virtual Form GetEditDatumForm()
    {
        return new Form();
    }

    /// <summary>
    /// Returns a form for doing a ellipsoid list edit.
    /// </summary>
    public virtual Form GetEditEllipsoidsForm()
    {
        return new Form();
    }

    /// <summary>
    /// Returns a form for doing a ellipsoid edit.
    /// </summary>
    public virtual Form GetEditEllipsoidForm()
    {
        return new Form();
    }

    /// <summary>
    /// Calls the Form.ShowDialog method
    /// </summary>
    /// <param name="form">The form to display</param>
    /// <returns>The dialog result</returns>
    public virtual DialogResult ShowModal(Form form)
    {
        // The result is modal and has no owner argument, so the form is shown relative to the
        // active window.
        return form.ShowDialog();
    }
}

/// <summary>
/// A UserControl class that handles Geographic Coordinates selection of a GCS.
/// </summary>
/// <remarks>
/// This control is to be hosted by other WinForms applications. 
/// GCSSelectionPanel provides tabs for both searching for a coordinate system by name,
/// and also for browsing the contents of a library and its sublibraries.  
/// GCSSelectionPanel will show a button for editing libraries and GCS definitions 
/// unless the constructor call indicates that editing is not to be allowed.
/// </remarks>
public class GCSSelectionPanel : Panel
{
    #region Fields
    /// <summary>
    /// The form that is hosting this object
    /// </summary>
    private Form m_hostForm;
    private TabControl m_tabControl;
    private TabPage libraryPage, searchPage;
    private Button m_searchPageAcceptButton;
    private Button okButton;
    private Button cancelButton;
    private Panel bottomPanel;  // contains the ok/cancel buttons

    private IHostFormProvider m_hostFormProvider;
    private LibrarySelectionControl m_librarySelectionControl;
    private SearchSelectionControl m_searchSelectionControl;
    /// <summary>
    /// The currently selected GCS. Note that this GCS will be "IsFavorite" regardless of whether or not it 
    /// was selected in the tree or from the favorites button.
    /// </summary>
    private BaseGCS m_selectedGCS;
    /// <summary>
    /// The most recent GCS selected on the library page.
    /// </summary>
    private BaseGCS m_libraryPageSelectedGCS;
    /// <summary>
    /// the most recent GCS selected on the search page.
    /// </summary>
    private BaseGCS m_searchPageSelectedGCS;
    /// <summary>
    /// The current user's name for purposes of showing it and determining where to store the organization file.
    /// </summary>
    private string m_userOrganizationName;

    // The image keys for the type of nodes
    /// <summary>
    /// Node type library node
    /// </summary>
    public static string LibraryImageKey = "Library";
    /// <summary>
    /// Node type favorites node
    /// </summary>
    public static string FavoritesImageKey = "Favorites";
    /// <summary>
    /// Node type group
    /// </summary>
    public static string GroupImageKey = "Group";
    /// <summary>
    /// Node type gcs node
    /// </summary>
    public static string GCSImageKey = "GCS";

    // form layout constants
    /// <summary>
    /// Vertical position of buttons
    /// </summary>
    private static int BTN_Y = 12;

    /// <summary>
    /// Height of button panel
    /// </summary>
    private static int PANELHEIGHT = 40;

    /// <summary>
    /// Width of button panel
    /// </summary>
    private static int PANELWIDTH = 300;
    #endregion Fields

    #region Constructors
    /// <summary>
    /// Create a new GCSSelectionPanel
    /// </summary>
    /// <param name="initialSelection">The initially selected GCS</param>
    /// <param name="favoritesFileList">The list of favorites files</param>
    /// <param name="hostForm">A parent form for this form</param>
    /// <param name="imageList">An list of images to show next to the names of the items, or null for the default image list</param>
    /// <param name="createFavoritesIfNeeded">True to guarentee a favorites file</param>
    /// <param name="allowOrganizationModification">True to allow the organization of GCSs to change</param>
    /// <param name="allowUserLibraryModification">True to allow editing user libraries and their GCS definitions</param>
    /// <param name="hostFormProvider">an interface that is used for showing dialogs. May be null for a default handler. </param>
    /// <param name="gcsFilter">Filter that determines which GCSs will show up i the lists. </param>
    /// <param name="searchSettingsSaver"> A class that handles saving and retrieving of search settings to and from a persistent place </param>
    public GCSSelectionPanel(BaseGCS initialSelection, string favoritesFileList, Form hostForm, ImageList imageList, bool createFavoritesIfNeeded, bool allowOrganizationModification, bool allowUserLibraryModification, IHostFormProvider hostFormProvider, GCSFilterDelegate gcsFilter, ISearchSettingsSaver searchSettingsSaver)
    {
        // below is to cleanup if an error happens while the form is being initialized
        bool keep = false;
        try
        {
            m_hostForm = hostForm;
            // A null provider is replaced here, so HostFormProvider is never null after
            // construction despite its summary.
            m_hostFormProvider = null == hostFormProvider ? new DefaultHostFormProvider() : hostFormProvider;
            if (null == imageList)
            {
                // GetDefaultImageList can itself return null when an icon resource fails to load,
                // so imageList may still be null when passed on.
                imageList = GetDefaultImageList();
            }
            InitializeComponent(initialSelection, favoritesFileList, imageList, createFavoritesIfNeeded, allowOrganizationModification, allowUserLibraryModification, gcsFilter, searchSettingsSaver);
            // This is set only after InitializeComponent returns; if construction throws, the
            // finally disposes the partly built panel before the exception leaves the constructor.
            keep = true;
        }
        finally
        {
            if (!keep)
            {
                // base.Dispose is called directly rather than the override, so CleanupComponents
                // and SaveSettings do not run on a half-initialized panel.
                base.Dispose(true);
            }
        }
    }

    /// <summary>
    /// Create a new GCSSelectionPanel
    /// </summary>
    /// <param name="initialSelection">The initially selected GCS</param>
    /// <param name="favoritesFileList">The list of favorites files</param>
    /// <param name="hostForm">A parent form for this form</param>
    /// <param name="imageList">An list of images to show next to the names of the items, or null for the default image list</param>
    /// <param name="createFavoritesIfNeeded">True to guarentee a favorites file</param>
    /// <param name="allowOrganizationModification">True to allow the organization of GCSs to change</param>
    /// <param name="allowUserLibraryModification">True to allow editing user libraries and their GCS definitions</param>
    /// <param name="hostFormProvider">an interface that is used for showing dialogs. May be null for a default handler. </param>
    /// <param name="gcsFilter">Filter that determines which GCSs will show up i the lists. </param>
    public GCSSelectionPanel(BaseGCS initialSelection, string favoritesFileList, Form hostForm, ImageList imageList, bool createFavoritesIfNeeded, bool allowOrganizationModification, bool allowUserLibraryModification, IHostFormProvider hostFormProvider, GCSFilterDelegate gcsFilter)
    {
        // below is to cleanup if an error happens while the form is being initialized
        bool keep = false;
        try
        {
            m_hostForm = hostForm;
            m_hostFormProvider = null == hostFormProvider ? new DefaultHostFormProvider() : hostFormProvider;
            if (null == imageList)
            {
                imageList = GetDefaultImageList();
            }
            // This overload passes no search settings saver, so search settings are not persisted.
            InitializeComponent(initialSelection, favoritesFileList, imageList, createFavoritesIfNeeded, allowOrganizationModification, allowUserLibraryModification, gcsFilter, null);
            keep = true;
        }
        finally
        {
            if (!keep)
            {
                base.Dispose(true);
            }
        }
    }

    void CleanupComponents()
    {
        if (null != m_searchSelectionControl)
        {
            // Settings are saved before the pages are disposed, while the search control is still
            // alive.
            m_searchSelectionControl.SaveSettings();
        }

        // Each child is nulled after disposal, so a second Dispose does not dispose it again.
        if (null != libraryPage)
        {
            libraryPage.Dispose();
            libraryPage = null;
        }
        if (null != searchPage)
        {
            searchPage.Dispose();
            searchPage = null;
        }
        if (null != m_tabControl)
        {
            m_tabControl.Dispose();
            m_tabControl = null;
        }
    }

    /// <summary>
    /// Saves the search settings and releases the child controls
    /// </summary>
    [HandleProcessCorruptedStateExceptions]
    protected override void Dispose(bool disposing)
    {
        // Managed children are released only on an explicit Dispose; the finalizer path must not
        // touch other managed objects.
        if (disposing)
        {
            try
            {
                CleanupComponents();
            }
            finally
            {
                base.Dispose(true);
            }
        }
        else
        {
            base.Dispose(false);
        }
    }
    #endregion Constructors

    #region Properties
    /// <summary>
    /// Return the selected GCS, or null if nothing is selected.
    /// </summary>
    public BaseGCS SelectedGCS
    {
        // A fresh BaseGCS is built over the same Peer on each read, so the caller's object is
        // separate from the one this panel holds.
        get { BaseGCS baseGCS = m_selectedGCS; if (null == baseGCS) return baseGCS; return new BaseGCS(baseGCS.Peer); }
    }
    #endregion Properties

    #region Methods
    /// <summary>
    /// Get the default image list
    /// </summary>
    /// <returns>the default image list, containing only icons</returns>
    public ImageList GetDefaultImageList()
    {
        try
        {
            ImageList imageList = new ImageList();
            imageList.ColorDepth = ColorDepth.Depth32Bit;
            // The icons are read from the embedded resources
            Assembly assembly = System.Reflection.Assembly.GetExecutingAssembly();
            Icon library16X = null;
            Icon gcs16X = null;
            Stream iconStream = null;
            // GetManifestResourceStream returns null for a missing name; the Icon constructor then
            // throws and the catch returns null instead of a partial list.
            iconStream = assembly.GetManifestResourceStream("FolderClosed.ico");
            library16X = new Icon(iconStream);
            iconStream = assembly.GetManifestResourceStream("GeoCoord.ico");
            gcs16X = new Icon(iconStream);

            ImageList.ImageCollection images = imageList.Images;

            // Library, favorites and group nodes share one folder icon; only GCS nodes get a
            // separate image. Keys must match the static image key names.
            images.Add(GCSSelectionPanel.LibraryImageKey, library16X);
            images.Add(GCSSelectionPanel.FavoritesImageKey, library16X);
            images.Add(GCSSelectionPanel.GroupImageKey, library16X);
            images.Add(GCSSelectionPanel.GCSImageKey, gcs16X);

            return imageList;
        }
        catch (System.Exception)
        {
            return null;
        }
    }

    /// <summary>
    /// Get/Set the current user's name
    /// </summary>
    /// <remarks>
    /// The user's name is used to create the Organization.GCD file.  If this value is null, the current user's name is looked up from "My Documents" and used.
    /// </remarks>
    public string UserOrganizationName
    {
        get { return m_userOrganizationName; }
        set { m_userOrganizationName = value; }
    }

    /// <summary>
    /// Calls the users library selection control to write out any organization changes
    /// </summary>
    public void WriteOrganizationFiles()
    {
        m_librarySelectionControl.WriteOrganizationFiles();
    }

    /// <summary>
    /// Set the selected GCS
    /// </summary>
    internal void SetSelectedGCS(BaseGCS gcs, object sender)
    {
        // we must keep the selected GCS in our own memory.  Otherwise the caller's reference may be GC'd
        if (null != gcs)
        {
            // A new wrapper over the same Peer is stored so the panel's copy does not depend on
            // the caller keeping its own reference alive.
            BaseGCS workingGCS = new BaseGCS(gcs.Peer);
            m_selectedGCS = workingGCS;
            // Each page remembers its own last selection so switching tabs can restore it; a null
            // gcs clears only the current selection, not the per-page ones.
            if (sender == m_librarySelectionControl)
                m_libraryPageSelectedGCS = workingGCS;
            else if (sender == m_searchSelectionControl)
                m_searchPageSelectedGCS = workingGCS;
        }
        else
            m_selectedGCS = null;
        // OK is enabled exactly when a selection exists.
        okButton.Enabled = null != m_selectedGCS;
    }

    internal void AddGCSToFavorites(BaseGCS gcs)
    {
        m_librarySelectionControl.AddGCSToFavorites(gcs);
    }
    #endregion Methods

    #region Internal Properties
    /// <summary>
    /// Access the IHostFormProvider for the control (maybe null)
    /// </summary>
    internal IHostFormProvider HostFormProvider
    {
        get { return m_hostFormProvider; }
    }
    #endregion Internal Properties
    #region Event Handlers
    private void TabPageChanged(object sender, TabControlEventArgs eventArgs)
    {
        if (eventArgs.Action == TabControlAction.Selected)
        {
            if (eventArgs.TabPage == searchPage)
            {
                // On the search page, Enter triggers the search control's own button instead of
                // OK.
                m_hostForm.AcceptButton = m_searchPageAcceptButton;

                // The current selection switches to whatever that page last selected, which may be
                // null and then disables OK below.
                m_selectedGCS = m_searchPageSelectedGCS;
            }
            else
            {
                m_hostForm.AcceptButton = okButton;
                m_selectedGCS = m_libraryPageSelectedGCS;
            }
        }
        // This runs for every tab event, not only Selected, so the button always reflects the
        // current selection.
        okButton.Enabled = null != m_selectedGCS;
    }
    #endregion Event Handlers

    #region Internal/Private methods
    /// <summary>
    /// Initialize this control
    /// </summary>
    private void InitializeComponent(BaseGCS initialSelection, string favoritesFileList, ImageList imageList, bool createFavoritesIfNeeded, bool allowOrganizationModification, bool allowUserLibraryModification, GCSFilterDelegate gcsFilter, ISearchSettingsSaver searchSettingsSaver)
    {
        okButton = new Button();
        cancelButton = new Button();

        okButton.DialogResult = DialogResult.OK;
        okButton.Location = new System.Drawing.Point(20, BTN_Y);
        okButton.Size = new Size(96, 24);
        okButton.TabIndex = 10;
        okButton.Text = GeoCoordinateLocalization.GetLocalizedString("Ok");
        cancelButton.DialogResult = DialogResult.Cancel;
        cancelButton.Location = new System.Drawing.Point(130, BTN_Y);
        cancelButton.Size = new Size(96, 24);
        cancelButton.TabIndex = 11;
        cancelButton.Text = GeoCoordinateLocalization.GetLocalizedString("Cancel");

        m_hostForm.AcceptButton = okButton;
        m_hostForm.CancelButton = cancelButton;


        bottomPanel = new Panel();
        bottomPanel.Size = new Size(PANELWIDTH, PANELHEIGHT);
        bottomPanel.Dock = DockStyle.Bottom;
        bottomPanel.SuspendLayout();
        bottomPanel.Controls.Add(okButton);
        bottomPanel.Controls.Add(cancelButton);
        bottomPanel.ResumeLayout();

        // Put the library control on the Library page
        libraryPage = new TabPage();
        libraryPage.Text = GeoCoordinateLocalization.GetLocalizedString("Library");
        libraryPage.Dock = DockStyle.Fill;
        libraryPage.TabIndex = 0;
        //
        // LibrarySelectionPanel1
        //
        m_librarySelectionControl = new LibrarySelectionControl(initialSelection, favoritesFileList, imageList, createFavoritesIfNeeded, allowOrganizationModification, allowUserLibraryModification, this, gcsFilter);
        m_librarySelectionControl.Dock = DockStyle.Fill;
        libraryPage.Controls.Add(m_librarySelectionControl);
        
        // Create the search tab
        m_searchPageAcceptButton = new System.Windows.Forms.Button();
        //
        // searchPage
        //
        searchPage = new TabPage();
        searchPage.Text = GeoCoordinateLocalization.GetLocalizedString("Search");
        searchPage.Dock = DockStyle.Fill;
        searchPage.TabIndex = 2;
        m_searchSelectionControl = new SearchSelectionControl(m_searchPageAcceptButton, this, gcsFilter, searchSettingsSaver);
        searchPage.Controls.Add(m_searchSelectionControl);

        // Create the tab control and add the tab pages
        m_tabControl = new TabControl();
        m_tabControl.Location = new System.Drawing.Point(0, 0);
        m_tabControl.SelectedIndex = 0;
        m_tabControl.TabIndex = 0;
        m_tabControl.Dock = DockStyle.Fill;
        m_tabControl.Selected += new TabControlEventHandler(TabPageChanged);

        m_tabControl.SuspendLayout();
        m_tabControl.Controls.Add(libraryPage);
        m_tabControl.Controls.Add(searchPage);

        m_tabControl.ResumeLayout();

        //
        // GCSSelectionPanel
        //
        this.SuspendLayout();
        this.Controls.Add(this.m_tabControl);
        this.Controls.Add(this.bottomPanel);
        this.ResumeLayout();

        this.Size = new System.Drawing.Size(750, 600);
    }
    #endregion Internal/Private methods
}
}
