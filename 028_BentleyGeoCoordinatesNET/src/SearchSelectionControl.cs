/*
 * Provides a search page: the user types words and picks any-word or all-words matching, and the
 * search runs on a BackgroundWorker whose results fill a details ListView. StartSearch locks the
 * options and hands the text to DoSearchInBackground, which splits it on spaces and calls
 * LibrarySearcher.FindInLibrary with ReportProgress as its progress and cancel callback.
 * SearchCompleted then replaces the rows and unlocks the controls. Each row's Tag holds its
 * BaseGCS, which ClearResults disposes when rows are replaced or the control is released.
 * Selection and double click pass the chosen GCS to the owning GCSSelectionPanel, and column order
 * and widths go through an optional ISearchSettingsSaver.
 */
using System;
using System.Windows.Forms;
using System.ComponentModel;
using System.Drawing;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Diagnostics.CodeAnalysis;
using System.Resources;
using System.Runtime.ExceptionServices;
namespace Bentley.GeoCoordinatesNET
{
public class SearchSelectionControl : Panel
    {
        /// <summary>
        /// Layout in pixels. Static initializers run in textual order, so each derived value below
        /// must stay after the values it reads, or it would read 0.
        /// </summary>
        static                   int                             SPACING_Y=   2;
        static                   int                             SPACING_X=   8;
        static                   int                             LABEL_X=    10;
        static                   int                             LABEL_H=    20;      
        static                   int                             LABEL_W=    80;      
        static                   int                             FIELD_X=    98;
        static                   int                             FIELD_H=    20;      
        static                   int                             FIELD_W=    340;     
        /// <summary>
        /// 446 = 98 + 348; InitializeComponent later recomputes the Find button's X from the right
        /// edge, so this is only its starting place.
        /// </summary>
        static                   int                             SEARCHBUTTON_X=    (FIELD_X + 348);
        static                   int                             SEARCHBUTTON_W=    90;      
        static                   int                             TOPBUTTON_H=    20;      
        /// <summary>
        /// 544 = 446 + 98, likewise replaced in InitializeComponent by a position measured from the
        /// right edge.
        /// </summary>
        static                   int                             STOPBUTTON_X=    (SEARCHBUTTON_X + 98);
        static                   int                             STOPBUTTON_W=    70;      
        static                   int                             SEARCH_Y=    10;      
        static                   int                             RADIOBUTTON_Y=    34;      
        static                   int                             ANYWORD_X=    FIELD_X;
        static                   int                             RADIOBUTTON_H=    20;      
        static                   int                             RADIOBUTTON_W=    120;     
        static                   int                             ALLWORDS_X=    (ANYWORD_X + 120);
        /// <summary>
        /// The list starts 22 below the option buttons: 34 + 22 = 56.
        /// </summary>
        static                   int                             LISTVIEW_Y=    (RADIOBUTTON_Y + 22);
        static                   int                             LISTVIEW_X=    10;      
        static                   int                             LISTVIEW_W=    600;     
        static                   int                             LISTVIEW_H=    500;     
        static                   int                             ADDFAVORITE_X=    20;      
        /// <summary>
        /// The bottom button row sits 2 below the list: 56 + 500 + 2 = 558.
        /// </summary>
        static                   int                             BUTTON_Y=    (LISTVIEW_Y + LISTVIEW_H + 2);
        static                   int                             BUTTON_W=    130;     
        static                   int                             BUTTON_H=    24;      
        static                   int                             PROPERTIES_X=    (ADDFAVORITE_X + BUTTON_W + 8);
        static                   int                             RIGHT_PAD=    10;
        /// <summary>
        /// 620 = 10 + 600 + 10; together with PANEL_H (558 + 24 + 2 = 584) this is the design size
        /// the anchored children are laid out against.
        /// </summary>
        static                   int                             PANEL_W=    (LISTVIEW_X + LISTVIEW_W + RIGHT_PAD);
        static                   int                             PANEL_H=    (BUTTON_Y + BUTTON_H + 2);
        static                   int                             PROGRESSBAR_X=    (PROPERTIES_X + BUTTON_W + SPACING_X);
        static                   int                             PROGRESSBAR_Y=    (BUTTON_Y + 3);
        /// <summary>
        /// Stretches to 8 short of the right edge: 620 - 8 - 296 = 316, where PROGRESSBAR_X is 20 +
        /// 130 + 8 + 130 + 8 = 296.
        /// </summary>
        static                   int                             PROGRESSBAR_W=    (-SPACING_X - PROGRESSBAR_X + PANEL_W);
        static                   int                             PROGRESSBAR_H=    18;


        Label                           m_searchLabel;
        TextBox                         m_searchTextField;
        Button                          m_searchButton;
        Button                          m_stopSearchButton;
        ListView                        m_listView;
        ListViewSorter                  m_listViewSorter;
        Button                          m_addFavoriteButton;
        Button                          m_propertiesButton;

        /// <summary>
        /// Receives the selected GCS and favorites, and supplies the host form provider used for
        /// the properties dialog.
        /// </summary>
        GCSSelectionPanel               m_gcsSelectionPanel;
        RadioButton                     m_anyWordButton;
        RadioButton                     m_allWordsButton;
        ProgressBar                     m_progressBar;
        /// <summary>
        /// True for any-word matching, false for all-words. The worker thread reads it, and the
        /// radio buttons are disabled while a search runs, so it cannot change mid-search.
        /// </summary>
        bool                            m_anyWord;
        BackgroundWorker                m_backgroundWorker;
        /// <summary>
        /// Text of the last started search; EnableItems keeps Find disabled while the field still
        /// holds exactly this text.
        /// </summary>
        string                          m_lastSearchText;
        /// <summary>
        /// Set only from TextFieldVisibleChanged until its first tick, when SelectTimerTimeout
        /// stops it and clears it.
        /// </summary>
        Timer                           m_selectTimer;
        /// <summary>
        /// Created on the worker thread by the first search and reused by later ones; disposed by
        /// ReleaseResources, or by SearchCompleted when a search was still running at release.
        /// </summary>
        LibrarySearcher                 m_librarySearcher;
        /// <summary>
        /// May be null, in which case every result is listed.
        /// </summary>
        GCSFilterDelegate               m_gcsFilter;
        /// <summary>
        /// May be null; GetSettings then yields no saved columns and SaveSettings does nothing.
        /// </summary>
        ISearchSettingsSaver            m_settingsSaver;

        internal SearchSelectionControl (Button searchButton, GCSSelectionPanel selectionPanel, GCSFilterDelegate gcsFilter, ISearchSettingsSaver settingsSaver)
            {
            bool                initialized = false;

            try
                {
                // These fields must be set before InitializeComponent, which reads m_anyWord for
                // the radio buttons and m_settingsSaver for the column layout.
                m_gcsSelectionPanel = selectionPanel;
                m_lastSearchText = null;
                m_selectTimer = null;
                m_librarySearcher = null;
                m_anyWord = true;
                m_gcsFilter = gcsFilter;
                m_settingsSaver = settingsSaver;
                
                InitializeComponent (searchButton);
                initialized = true;
                }
            finally
                {
                // If InitializeComponent threw, only the Panel base is disposed; calling
                // base.Dispose directly bypasses this class's override, so ReleaseResources does
                // not run against a half-built control, and the exception still propagates.
                if (!initialized)
                    base.Dispose (true);
                }
            }   //  constructor

        /// <summary>
        /// Disposes the searcher first (or, while a search runs, cancels it and leaves the searcher
        /// to SearchCompleted), then every result's BaseGCS through ClearResults;
        /// m_listView is nulled last so a repeat call skips the loop.
        /// </summary>
        void ReleaseResources ()
            {
            LibrarySearcher                     librarySearcher = m_librarySearcher;
            if (m_backgroundWorker.IsBusy)
                {
                m_backgroundWorker.CancelAsync ();
                }
            else if (null != librarySearcher)
                {
                librarySearcher.Dispose ();
                m_librarySearcher = null;
                }

            ClearResults ();
            // SearchCompleted also tests this null to tell that the control was released while the
            // worker was running.
            m_listView = null;
            }

        //  -----------------------------------
        //  Controller
        //  -----------------------------------
        internal void TextChanged (object sender, EventArgs eventArgs)
            {
            // Runs on every edit, so Find is re-enabled as soon as the text differs from the last
            // search.
            EnableItems ();
            }   //  TextChanged

        internal void SearchButtonClicked (object sender, EventArgs eventArgs)
            {
            StartSearch ();
            }   //  SearchButtonClicked

        internal void StopSearchButtonClicked (System.Object sender, System.EventArgs eventArgs)
            {
            // CancelAsync only sets CancellationPending; ReportProgress hands that flag back to
            // the searcher on each progress call, and SearchCompleted restores the controls once
            // the worker ends.
            if (m_backgroundWorker.IsBusy)
                m_backgroundWorker.CancelAsync ();
            }   //  StopSearchButtonClicked

        //double click is equivalent to OK on main CS Selection dialog
        internal void ResultDoubleClicked (System.Object sender, System.EventArgs eventArgs)
            {
            BaseGCS                 selectedGCS = GetSelectedGCS ();
            if (null != selectedGCS)
                {
                // The GCS is handed to the panel before the dialog result is set, so it is in
                // place when the dialog closes.
                m_gcsSelectionPanel.SetSelectedGCS (selectedGCS, this);
                Form                parentForm = FindForm ();
                // Setting DialogResult closes a modal form; with no parent form only the selection
                // update happens.
                if (null != parentForm)
                    parentForm.DialogResult = DialogResult.OK;
                }
            }   //  ResultDoubleClicked

        /// <summary>
        /// Returns the Tag of the first selected row, or null when nothing is selected or the Tag
        /// holds no BaseGCS. The object is the one stored in the row, which ClearResults disposes
        /// when the rows are replaced.
        /// </summary>
        internal BaseGCS GetSelectedGCS ()
            {
            //  can only have one selection, find first in list
            ListView.SelectedListViewItemCollection     selectedItems = m_listView.SelectedItems;
            if ((null != selectedItems) && (0 != selectedItems.Count))
                {
                ListViewItem                listViewItem = selectedItems [0];
                return listViewItem.Tag as BaseGCS;
                }

            return null;
            }   //  GetSelectedGCS

        internal void PropertiesButtonClicked (System.Object sender, System.EventArgs eventArgs)
            {
            BaseGCS                 selectedGCS = GetSelectedGCS ();
            if (null != selectedGCS)
                {
                // The host supplies the form; PropertiesFormContents is built on it with the
                // selected GCS before ShowModal shows it, and the form is disposed here once
                // ShowModal returns.
                Form                    propertiesForm = m_gcsSelectionPanel.HostFormProvider.GetShowPropertiesForm ();
                PropertiesFormContents  propertiesContents = new PropertiesFormContents (propertiesForm, selectedGCS, false, false, false);
                m_gcsSelectionPanel.HostFormProvider.ShowModal (propertiesForm);
                if (null != propertiesForm)
                    propertiesForm.Dispose ();
                }
            }   //  PropertiesButtonClicked

        /// <summary>
        /// Unlike Properties, which needs exactly one selected row, this adds the GCS of every
        /// selected row whose Tag is a BaseGCS.
        /// </summary>
        internal void AddFavoriteButtonClicked (System.Object sender, System.EventArgs eventArgs)
            {
            ListView.SelectedListViewItemCollection     selectedItems = m_listView.SelectedItems;            
            if (null != selectedItems)
                {
                foreach (ListViewItem selectedItem in selectedItems)
                    {
                    BaseGCS                 selectedGCS = null;

                    selectedGCS = selectedItem.Tag as BaseGCS;
                    if (null != selectedGCS)
                        m_gcsSelectionPanel.AddGCSToFavorites (selectedGCS);
                    }
                }
            }   //  AddFavoriteButtonClicked

        /// <summary>
        /// Add to Favorites needs at least one selected row and Properties exactly one; with three
        /// rows selected, Add is enabled and Properties disabled.
        /// </summary>
        internal void ListViewSelectionChanged (object sender, ListViewItemSelectionChangedEventArgs eventArgs)
            {
            ListView.SelectedListViewItemCollection     selectedItems = m_listView.SelectedItems;            
            if (null != selectedItems)
                {
                int     selectedCount = selectedItems.Count;
                if (0 != selectedCount)
                    {
                    m_addFavoriteButton.Enabled = true;
                    m_propertiesButton.Enabled = (1 == selectedCount);
                    }
                else
                    {
                    m_propertiesButton.Enabled = false;
                    m_addFavoriteButton.Enabled = false;
                    }
                }
            else
                {
                m_propertiesButton.Enabled = false;
                m_addFavoriteButton.Enabled = false;
                }

            // The first selected GCS is pushed to the panel; when nothing is selected the panel
            // keeps its previous selection.
            BaseGCS     selectedGCS = GetSelectedGCS ();
            if (null != selectedGCS)
                m_gcsSelectionPanel.SetSelectedGCS (selectedGCS, this);
            }   //  ListViewSelectionChanged

        internal void SelectTimerTimeout (object sender, EventArgs eventArgs)
            {
            // The timer is one-shot: it is stopped and dropped on its first tick.
            m_selectTimer.Stop ();
            m_selectTimer = null;

            //  select text in text field
            m_searchTextField.Select ();
            }    //  SelectTimerTimeout

        internal void TextFieldVisibleChanged (object sender, EventArgs eventArgs)
            {
            // Visible here is this panel's property, not the text field's.
            if (Visible)
                {
                EnableItems ();

                //  set timer to select text in text field so that it has a chance to be set first
                m_selectTimer = new Timer();
                // Each time the panel becomes visible a new 10 ms timer is created and stored in
                // m_selectTimer.
                m_selectTimer.Interval = 10;
                m_selectTimer.Tick += new EventHandler(this.SelectTimerTimeout);
                m_selectTimer.Start();
                }
            }   //  TextFieldVisibleChanged

        internal void RadioButtonClicked (object sender, EventArgs eventArgs)
            {
            // The sender decides which button's Checked state sets m_anyWord; any other sender
            // leaves it unchanged.
            RadioButton     radioButton = sender as RadioButton;

            if (m_anyWordButton == radioButton)
                {
                m_anyWord = m_anyWordButton.Checked;
                }
            else if (m_allWordsButton == radioButton)
                {
                m_anyWord = !m_allWordsButton.Checked;
                }

            // A rerun happens only when the text splits into more than one piece: "utm zone" gives
            // 2 pieces and reruns, "utm" gives 1 and does not, and "utm " gives 2 ("utm" and an
            // empty piece) and reruns.
            if (0 != m_searchTextField.Text.Length)
                {
                char[]                  delimiter = new char [] {' '};
                if (1 < m_searchTextField.Text.Split (delimiter).Length)
                    StartSearch ();
                }
            }   //  RadioButtonClicked

        //  column order, column widths
        internal void GetSettings (out int [] columnOrder, out int [] columnWidths, int expectedDimension)
            {
            columnOrder = null;
            columnWidths = null;

            if (null != m_settingsSaver)
                {
                int []                  savedColumnOrder, savedColumnWidths;

                m_settingsSaver.ReadState ();
                savedColumnOrder = m_settingsSaver.GetColumnOrder ();
                savedColumnWidths = m_settingsSaver.GetColumnWidths ();

                if (null != savedColumnOrder && savedColumnOrder.Length != expectedDimension)
                    savedColumnOrder = null;
                if (null != savedColumnWidths && savedColumnWidths.Length != expectedDimension)
                    savedColumnWidths = null;

                columnOrder = savedColumnOrder;
                columnWidths = savedColumnWidths;
                }     
            }   //  GetSettings

        /// <summary>
        /// Entry ii of each array belongs to column ii in creation order and holds its current
        /// display position and width, the shape InitializeComponent reads back; SaveState runs
        /// after both arrays are stored.
        /// </summary>
        internal void SaveSettings ()
            {
            if (null != m_settingsSaver)
                {
                ListView.ColumnHeaderCollection     columnHeaders = m_listView.Columns;
                int                                 numColumns = columnHeaders.Count;
                int []                              columnOrder = new int [numColumns];
                int []                              columnWidths = new int [numColumns];

                for (int ii = 0; ii < numColumns; ++ii)
                    {
                    columnOrder [ii] = columnHeaders [ii].DisplayIndex;
                    columnWidths [ii] = columnHeaders [ii].Width;
                    }

                m_settingsSaver.SaveColumnOrder (columnOrder);
                m_settingsSaver.SaveColumnWidths (columnWidths);
                m_settingsSaver.SaveState ();
                }
            }   //  SaveSettings

        // Required method for Designer support - do not modify
        // the contents of this method with the code editor.
        internal void InitializeComponent (Button searchButton)
        {
            ColumnHeader[] columnHeaderArray;

            // ApplyResources is called after each control's values are set in code, so any
            // matching entries in this resource set take precedence over them.
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SearchSelectionControl));

            //  --------  Search Label, Text Field, and Buttons  --------
            m_searchLabel = new Label ();
            m_searchLabel.Text =  GeoCoordinateLocalization.GetLocalizedString("SearchText");
            m_searchLabel.TextAlign = ContentAlignment.MiddleRight;
            m_searchLabel.Size = new Size (LABEL_W, LABEL_H);
            m_searchLabel.Location = new Point (LABEL_X,SEARCH_Y);
            m_searchLabel.TabIndex = 0;
            resources.ApplyResources(m_searchLabel, "SearchLabel");

            //  place label relative to search field
            Point                       labelFieldPoint = m_searchLabel.Location;
            Size                        labelFieldSize  = m_searchLabel.Size;

            
            // The Find button comes from the caller; here it is positioned, wired to
            // SearchButtonClicked and later added to this panel's controls.
            m_searchButton = searchButton;
            m_searchButton.Text = GeoCoordinateLocalization.GetLocalizedString ("FindNow");
            m_searchButton.Size = new Size (SEARCHBUTTON_W, TOPBUTTON_H);
            m_searchButton.Location = new Point (SEARCHBUTTON_X,SEARCH_Y);
            m_searchButton.Anchor = (AnchorStyles.Top | AnchorStyles.Right);
            m_searchButton.TabIndex = 3;
            m_searchButton.Click += new System.EventHandler(this.SearchButtonClicked);
            resources.ApplyResources(m_searchButton, "SearchButton");

            m_stopSearchButton = new Button();
            m_stopSearchButton.Text = GeoCoordinateLocalization.GetLocalizedString ("StopSearch");
            m_stopSearchButton.Size = new Size (STOPBUTTON_W, TOPBUTTON_H);
            m_stopSearchButton.Location = new Point (STOPBUTTON_X,SEARCH_Y);
            m_stopSearchButton.Anchor = (AnchorStyles.Top | AnchorStyles.Right);
            m_stopSearchButton.Enabled = false;
            m_stopSearchButton.TabIndex = 4;
            m_stopSearchButton.Click += new System.EventHandler(StopSearchButtonClicked);
            resources.ApplyResources(m_stopSearchButton, "StopSearchButton");

            // Sizes are read back after ApplyResources so the recomputed positions follow any size
            // the resources set.
            Size                        searchButtonSize = m_searchButton.Size;
            Size                        stopSearchButtonSize = m_stopSearchButton.Size;
            Point                       stopSearchButtonPoint = m_stopSearchButton.Location;

            //  Anchor the buttons relative to the right of the panel
            stopSearchButtonPoint.X = PANEL_W + -SPACING_X - stopSearchButtonSize.Width;
            Point                       searchButtonPoint = m_searchButton.Location;
            searchButtonPoint.X = stopSearchButtonPoint.X + (-SPACING_X - searchButtonSize.Width);

            m_searchButton.Location = searchButtonPoint;
            m_stopSearchButton.Location = stopSearchButtonPoint;

            //  Search Field
            //--------
            Point                       searchTextFieldPoint;
            Size                        searchTextFieldSize;

            // The field starts 8 past the label and ends 8 before Find: x = 10 + 80 + 8 = 98,
            // width = 444 - 8 - 98 = 338.
            searchTextFieldPoint = new Point (labelFieldPoint.X + labelFieldSize.Width + SPACING_X, labelFieldPoint.Y);
            searchTextFieldSize = new Size (-SPACING_X - searchTextFieldPoint.X + searchButtonPoint.X, FIELD_H);
            m_searchTextField = new TextBox ();
            this.m_searchTextField.TextChanged += new System.EventHandler(this.TextChanged);
            m_searchTextField.Size = searchTextFieldSize;
            m_searchTextField.Location = searchTextFieldPoint;
            m_searchTextField.TabIndex = 2;
            m_searchTextField.Anchor = (AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right);
            this.m_searchTextField.VisibleChanged += new System.EventHandler(TextFieldVisibleChanged);

            //  --------  Options buttons  --------
            m_anyWordButton = new RadioButton ();
            m_anyWordButton.Text = GeoCoordinateLocalization.GetLocalizedString ("AnyWord");
            m_anyWordButton.Size = new Size (RADIOBUTTON_W, RADIOBUTTON_H);
            m_anyWordButton.Location = new Point (ANYWORD_X, RADIOBUTTON_Y);
            m_anyWordButton.Anchor = (AnchorStyles.Top | AnchorStyles.Left);
            // Mirrors m_anyWord, which the constructor sets before this runs; RadioButtonClicked
            // keeps the two in step afterwards.
            m_anyWordButton.Checked = m_anyWord;
            m_anyWordButton.Click += new System.EventHandler (RadioButtonClicked);
            resources.ApplyResources (m_anyWordButton, "AnyWord");
            
            Point                       anyWordPoint = m_anyWordButton.Location;
            Size                        anyWordSize = m_anyWordButton.Size;
            Point                       allWordsPoint = anyWordPoint;

            // All words sits 8 past Any word: 98 + 120 + 8 = 226.
            allWordsPoint.X = anyWordPoint.X + anyWordSize.Width + SPACING_X;

            m_allWordsButton = new RadioButton ();
            m_allWordsButton.Text = GeoCoordinateLocalization.GetLocalizedString ("AllWords");
            m_allWordsButton.Size = new Size (RADIOBUTTON_W, RADIOBUTTON_H);
            m_allWordsButton.Location = allWordsPoint;
            m_allWordsButton.Anchor = (AnchorStyles.Top | AnchorStyles.Left);
            m_allWordsButton.Checked = !m_anyWord;
            m_allWordsButton.Click += new System.EventHandler (RadioButtonClicked);
            resources.ApplyResources (m_allWordsButton, "AnyWord");

            //  --------  Add Favorite and Properties buttons  --------
            m_addFavoriteButton = new Button ();
            m_addFavoriteButton.Text = GeoCoordinateLocalization.GetLocalizedString ("AddToFavorites");
            m_addFavoriteButton.Size = new Size (BUTTON_W, BUTTON_H);
            m_addFavoriteButton.Location = new Point (ADDFAVORITE_X, BUTTON_Y);
            m_addFavoriteButton.Anchor = (AnchorStyles.Bottom | AnchorStyles.Left);
            m_addFavoriteButton.Click += new System.EventHandler (AddFavoriteButtonClicked);
            m_addFavoriteButton.TabIndex = 5;
            m_addFavoriteButton.Enabled = false;
            resources.ApplyResources (m_addFavoriteButton, "AddToFavoritesButton");

            Point                       addFavoriteButtonPoint = m_addFavoriteButton.Location;
            Size                        addFavoriteButtonSize = m_addFavoriteButton.Size;
            Point                       propertiesButtonPoint;
            
            propertiesButtonPoint = addFavoriteButtonPoint;
            // Properties sits 8 past Add to Favorites: 20 + 130 + 8 = 158.
            propertiesButtonPoint.X = addFavoriteButtonPoint.X + addFavoriteButtonSize.Width + SPACING_X;

            m_propertiesButton = new Button ();
            m_propertiesButton.Text = GeoCoordinateLocalization.GetLocalizedString ("Properties");
            m_propertiesButton.Size = new Size (BUTTON_W, BUTTON_H);
            m_propertiesButton.Location = propertiesButtonPoint;
            m_propertiesButton.Anchor = (AnchorStyles.Bottom | AnchorStyles.Left);
            m_propertiesButton.Click += new System.EventHandler (PropertiesButtonClicked);
            m_propertiesButton.TabIndex = 6;
            m_propertiesButton.Enabled = false;
            resources.ApplyResources (m_propertiesButton, "PropertiesButton");

            propertiesButtonPoint = m_propertiesButton.Location;
            Size                        propertiesButtonSize = m_propertiesButton.Size;

            Point                       progressBarPoint;
            Size                        progressBarSize;

            // The progress bar takes the rest of the bottom row: x = 158 + 130 + 8 = 296, width =
            // 620 - 8 - 296 = 316.
            progressBarPoint = new Point (propertiesButtonPoint.X + propertiesButtonSize.Width + SPACING_X, propertiesButtonPoint.Y);
            progressBarSize = new Size (-SPACING_X - progressBarPoint.X + PANEL_W, PROGRESSBAR_H);

            // If resource sizes push the buttons far enough right, the width is held at 4 rather
            // than dropping to zero or below.
            if (progressBarSize.Width < 4)
                progressBarSize.Width = 4;

            m_progressBar = new ProgressBar ();
            m_progressBar.Size = progressBarSize;
            m_progressBar.Location = progressBarPoint;
            m_progressBar.Anchor = (AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right);
            // Shown only while a search runs, from StartSearch to SearchCompleted.
            m_progressBar.Visible = false;

            //  --------  ListView below the above controls  --------
            m_listView = new ListView ();
            // The list is not docked; the Location, Size and Anchor set below place it between the
            // option buttons and the bottom buttons.
            m_listView.Dock = DockStyle.None;
            m_listView.View = View.Details;
            // The literals equal LISTVIEW_X, LISTVIEW_W and LISTVIEW_H; anchoring all four sides
            // makes the list grow and shrink with the panel.
            m_listView.Location = new Point (10, LISTVIEW_Y);
            m_listView.Size = new Size (600, 500);
            m_listView.Anchor = (AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right);
            m_listView.TabIndex = 4;
            m_listView.ItemSelectionChanged += new ListViewItemSelectionChangedEventHandler(this.ListViewSelectionChanged);
            // Keeps selected rows highlighted while focus is elsewhere, such as on the Properties
            // button.
            m_listView.HideSelection = false;
            m_listView.DoubleClick += new EventHandler(ResultDoubleClicked);
            m_listView.View = View.Details;
            m_listView.AllowColumnReorder = true;
            m_listViewSorter = new ListViewSorter (m_listView);

            // DoWork runs on a pool thread; RunWorkerCompleted is raised back on the thread that
            // started the worker, here the UI thread.
            m_backgroundWorker = new BackgroundWorker ();
            m_backgroundWorker.DoWork += new DoWorkEventHandler (DoSearchInBackground);
            m_backgroundWorker.RunWorkerCompleted += new RunWorkerCompletedEventHandler (SearchCompleted);
            // Without this, CancelAsync in StopSearchButtonClicked and ReleaseResources would
            // throw InvalidOperationException.
            m_backgroundWorker.WorkerSupportsCancellation = true;

            ListView.ColumnHeaderCollection     columnHeaders = m_listView.Columns;
            
            int [] savedColOrder = null, savedColWidth = null;
            // 7 must match the number of columns created below; saved arrays of any other length
            // are ignored.
            GetSettings (out savedColOrder, out savedColWidth, 7);

            columnHeaderArray = new ColumnHeader[7];

            columnHeaderArray[0] = new ColumnHeader();
            columnHeaderArray[0].Text = GeoCoordinateLocalization.GetLocalizedString ("KeyName");
            // The defaults of 130, 200, 60 and 80 apply only when no saved widths of the right
            // length exist.
            columnHeaderArray[0].Width = (null != savedColWidth) ? savedColWidth[0] : 130;
            
            columnHeaderArray[1] = new ColumnHeader();
            columnHeaderArray[1].Text = GeoCoordinateLocalization.GetLocalizedString ("Description");
            columnHeaderArray[1].Width = (null != savedColWidth) ? savedColWidth[1] : 200;
            
            columnHeaderArray[2] = new ColumnHeader();
            columnHeaderArray[2].Text = GeoCoordinateLocalization.GetLocalizedString ("Units");
            columnHeaderArray[2].Width = (null != savedColWidth) ? savedColWidth[2] : 60;

            columnHeaderArray[3] = new ColumnHeader();
            columnHeaderArray[3].Text = GeoCoordinateLocalization.GetLocalizedString ("Projection");
            columnHeaderArray[3].Width = (null != savedColWidth) ? savedColWidth[3] : 80;
            
            columnHeaderArray[4] = new ColumnHeader();
            columnHeaderArray[4].Text = GeoCoordinateLocalization.GetLocalizedString ("EPSG");
            columnHeaderArray[4].Width = (null != savedColWidth) ? savedColWidth[4] : 80;
            
            columnHeaderArray[5] = new ColumnHeader();
            columnHeaderArray[5].Text = GeoCoordinateLocalization.GetLocalizedString ("Datum");
            columnHeaderArray[5].Width = (null != savedColWidth) ? savedColWidth[5] : 80;
            
            columnHeaderArray[6] = new ColumnHeader();
            columnHeaderArray[6].Text = GeoCoordinateLocalization.GetLocalizedString ("Ellipsoid");
            columnHeaderArray[6].Width = (null != savedColWidth) ? savedColWidth[6] : 80;

            // Saved entry ii becomes column ii's display position, the same mapping SaveSettings
            // writes.
            if (null != savedColOrder)
                {
                for (int ii = 0; ii < columnHeaderArray.Length; ++ii)
                    columnHeaderArray[ii].DisplayIndex = savedColOrder [ii];
                }

            columnHeaders.AddRange(columnHeaderArray);

            // Layout is suspended while the panel is sized and filled, and done once at
            // ResumeLayout.
            this.SuspendLayout();

            //--------
            // search panel   
            //--------
            this.Dock = DockStyle.Fill;
            this.Size = new Size (PANEL_W, PANEL_H);
            this.Controls.Add (this.m_listView);
            this.Controls.Add (this.m_propertiesButton);
            this.Controls.Add (this.m_addFavoriteButton);
            this.Controls.Add (this.m_allWordsButton);
            this.Controls.Add (this.m_anyWordButton);
            this.Controls.Add (this.m_searchLabel);
            this.Controls.Add (this.m_searchTextField);
            this.Controls.Add (this.m_searchButton);
            this.Controls.Add (this.m_stopSearchButton);
            this.Controls.Add (this.m_progressBar);
            this.ResumeLayout();
        }	//	InitializeComponent

        //  Make sure buttons are enabled only if the corresponding operations are possible
        internal void EnableItems ()
            {
            // The comparison is ordinal and case-sensitive: after searching "utm", the text "utm"
            // keeps Find disabled, while "UTM" or "utm2" enables it.
            string                      searchText = m_searchTextField.Text;
            if (null != searchText && searchText.Length > 0 && !searchText.Equals(m_lastSearchText))
                m_searchButton.Enabled = true;
            else
                m_searchButton.Enabled = false;
            }   //  EnableItems

        internal void StartSearch()
            {
            // While a search runs the call is ignored, since RunWorkerAsync throws on a busy
            // worker.
            if (!m_backgroundWorker.IsBusy)
                {
                string                  searchText = m_searchTextField.Text;
                // Recorded even when empty, so EnableItems compares against whatever was last
                // submitted.
                m_lastSearchText = searchText;
                if (null != searchText && 0 != m_lastSearchText.Length)
                    {
                    m_stopSearchButton.Enabled = true;
                    m_stopSearchButton.Focus ();                    
                    m_progressBar.Visible = true;
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
                    m_searchTextField.Cursor = System.Windows.Forms.Cursors.WaitCursor;
                    m_anyWordButton.Enabled = false;
                    m_allWordsButton.Enabled = false;
                    m_searchButton.Enabled = false;

                    // The whole text goes to the worker; the split into words happens on the
                    // worker thread.
                    m_backgroundWorker.RunWorkerAsync (m_lastSearchText);
                    }
                else
                    {
                    // Empty text starts no worker and just removes the rows.
                    m_listView.Items.Clear();
                    }               
                }
            }   //  StartSearch

        /// <summary>
        /// Matches ShowProgress so Invoke can call it with the two boxed arguments.
        /// </summary>
        internal delegate void ShowProgressDelegate (UInt32 percentComplete, object userObject);
        internal void ShowProgress (UInt32 percentComplete, object arg)
            {
            // The cast assumes a value within the bar's range, 0 to 100 by default;
            // ProgressBar.Value throws ArgumentOutOfRangeException outside Minimum..Maximum.
            m_progressBar.Value = (int)percentComplete;
            }

        /// <summary>
        /// Passed to FindInLibrary and called from the worker thread. Invoke runs ShowProgress on
        /// the UI thread and blocks the worker until it finishes. The return value is the cancel
        /// request, true once CancelAsync has been called, and the attribute marshals it as a
        /// one-byte boolean.
        /// </summary>
        [return:MarshalAs (UnmanagedType.U1)]
        internal bool ReportProgress (UInt32 percentComplete, object arg)
            {
            if (m_progressBar.InvokeRequired)
                {
                object[]            args = { percentComplete, arg };
                m_progressBar.Invoke (new ShowProgressDelegate (ShowProgress), args);
                }
            else
                {
                ShowProgress (percentComplete, arg);
                }

            return m_backgroundWorker.CancellationPending;
            }   //  ReportProgress

        internal void DoSearchInBackground(object sender, DoWorkEventArgs args)
            {
            // Runs on the worker thread; the searcher is created by the first search and kept for
            // later ones.
            if (null == m_librarySearcher)
                m_librarySearcher = new LibrarySearcher ();

            string                          searchString = (string)args.Argument;
            char[]                          delimiter = new char [] {' '};
            // Splitting on single spaces keeps empty pieces: "utm  zone" gives "utm", "" and
            // "zone".
            string[]                        searchStrings = searchString.Split (delimiter);

            List<BaseGCS>                   foundGCSes;

            // m_anyWord is read here on the worker thread. An exception thrown here is caught by
            // BackgroundWorker and arrives as args.Error in SearchCompleted.
            foundGCSes = m_librarySearcher.FindInLibrary (searchStrings, m_anyWord, ReportProgress, null);
            args.Result = foundGCSes;
            }   //  DoSearchInBackground

        internal void ClearResults ()
            {
            // Disposes the BaseGCS held by every row's Tag and clears the Tag, then removes all
            // rows.
            ListView                    listView = m_listView;
            if (null != listView)
                {
                foreach (ListViewItem listViewItem in listView.Items)
                    {
                    BaseGCS         baseGCS = null;

                    baseGCS = listViewItem.Tag as BaseGCS;
                    if (null != baseGCS)
                        {
                        BaseGCS                sgcs2Delete = baseGCS;
                        sgcs2Delete.Dispose ();
                        listViewItem.Tag = null;
                        }
                    }
                m_listView.Items.Clear ();
                }
            }   //  ClearResults

        internal void SearchCompleted(object sender, RunWorkerCompletedEventArgs args)
            {
            // After the panel has released its resources, only the searcher is released here.
            if (null == m_listView)
                {
                if (null != m_librarySearcher)
                    {
                    m_librarySearcher.Dispose ();
                    m_librarySearcher = null;
                    }
                return;
                }

            // A cancelled, failed or empty result leaves the previous rows as they are. Results
            // that the filter rejects below are not disposed or kept.
            if (!args.Cancelled && null == args.Error && null != args.Result)
                {
                List<BaseGCS>           foundGCSes = (List<BaseGCS>)args.Result;

                // ClearResults runs only here, after a successful result arrives, so the old rows
                // stay until they can be replaced; BeginUpdate and EndUpdate keep the list from
                // redrawing for each row.
                m_listView.BeginUpdate();
                ClearResults ();

                foreach (BaseGCS gcs in foundGCSes)
                    {
                    // A null filter keeps everything; a filter returning false leaves the GCS out
                    // of the list.
                    if (null != m_gcsFilter && !m_gcsFilter (gcs))
                        {
                        //  skip it
                        continue;
                        }

                    // An EPSG code of 0 shows as a blank cell; any other, such as 1234, shows as
                    // its decimal text.
                    int                     epsgCode = gcs.GetEPSGCode (true);
                    ListViewItem            listItem = new ListViewItem (gcs.Name);
                    // The six subitems must follow the column order built in InitializeComponent:
                    // the item text fills the KeyName column, then Description, Units, Projection,
                    // EPSG, Datum and Ellipsoid.
                    ListViewItem.ListViewSubItem [] subItems = new ListViewItem.ListViewSubItem [6];

                    subItems [0] = new ListViewItem.ListViewSubItem (listItem, gcs.Description);
                    subItems [1] = new ListViewItem.ListViewSubItem (listItem,gcs.Units);
                    subItems [2] = new ListViewItem.ListViewSubItem (listItem,gcs.Projection);
                    string                      tempEPSG;

                    //  Some might not have EPSG codes.
                    if (0 == epsgCode)
                        tempEPSG = string.Empty;
                    else
                        tempEPSG = string.Format ("{0}", epsgCode);

                    subItems [3] = new ListViewItem.ListViewSubItem (listItem, tempEPSG);
                    subItems [4] = new ListViewItem.ListViewSubItem (listItem,gcs.DatumName);
                    subItems [5] = new ListViewItem.ListViewSubItem (listItem,gcs.EllipsoidName);

                    // From here the row holds the GCS; ClearResults disposes it when the rows are
                    // next replaced or the control is released.
                    listItem.Tag = gcs;
                    listItem.SubItems.AddRange (subItems);
                    m_listView.Items.Add (listItem);
                    }

                m_listView.EndUpdate ();
                }

            // The controls are restored after cancelled and failed searches too.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
            m_searchTextField.Cursor = System.Windows.Forms.Cursors.Default;
            m_anyWordButton.Enabled = true;
            m_allWordsButton.Enabled = true;
            // Find is enabled here, then EnableItems disables it again if the text still equals
            // the search just run.
            m_searchButton.Enabled = true;
            m_searchButton.Focus ();
            m_stopSearchButton.Enabled = false;
            m_progressBar.Visible = false;

            EnableItems ();
            }   //  SearchCompleted
        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose ([MarshalAs (UnmanagedType.U1)] bool disposing)
            {
            // On the disposing path the results and searcher are released first, and base.Dispose
            // in the finally runs even if that release throws; the other path only calls the base.
            if (disposing)
                {
                try
                    {
                    ReleaseResources ();
                    }
                finally
                        {
                    base.Dispose (true);
                    }
                }
            else
                {
                base.Dispose (false);
                }
            }
        }
    }
