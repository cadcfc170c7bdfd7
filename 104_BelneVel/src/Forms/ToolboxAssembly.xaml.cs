/*
 * Drives a WPF panel for building a sign assembly. The user picks or creates an assembly, places
 * panels on a grid of front and back location buttons, chooses a post through a chain of combo
 * boxes, and then places the result in the drawing by posting an editor command. The working state
 * lives in the static PeltelinSigns members CurAssembly, CurPanel and Mode, and the handlers read
 * and replace them. A change to Mode reaches SetModeView, SetModeCreate or SetModeEdit through the
 * bound tbMode text box. Post definitions are filtered by assembly area and width through InRange,
 * then narrowed by installation, mounting, state, sign type and option. When a step finds no
 * match, it falls back to defaults chosen by the first panel's state, and the border colour of
 * each location button records which positions hold a panel.
 */
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.DatabaseServices;
using Common.Forms;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using System.Windows.Media;
using Microsoft.Win32;
using Common;
using BelneVel.Properties;
using Expander = System.Windows.Controls.Expander;
using ListView = System.Windows.Controls.ListView;
using ListViewItem = System.Windows.Controls.ListViewItem;
using MenuItem = System.Windows.Controls.MenuItem;
using TextBox = System.Windows.Controls.TextBox;
using UserControl = System.Windows.Controls.UserControl;
using Visibility = System.Windows.Visibility;
using Transaction = Autodesk.AutoCAD.DatabaseServices.Transaction;
using Curve = Autodesk.AutoCAD.DatabaseServices.Curve;
using Alignment = Autodesk.Civil.DatabaseServices.Alignment;

namespace BelneVel.Forms
{
    public partial class ToolboxAssembly : UserControl
    {
        #region Declarations

        /// <summary>
        /// The forty location buttons: the front buttons first, then the back ones, each group in
        /// the name order 00 to 43. Each button's Content string is the location key compared with
        /// SignPanel.Location. The list order is the order in which GetFreePosition scans for an
        /// open spot.
        /// </summary>
        private List<Button> btnLocations = null;
        /// <summary>
        /// Post definitions currently offered to the post combo boxes. It starts as the full set
        /// and is rebuilt from xmlPostDefs by area and width in buttonPanel_Click,
        /// cbAssemblies_SelectionChanged and buttonOpen_Click.
        /// </summary>
        private List<PostDef> postDefFilter = null;
        /// <summary>
        /// Reader over the post definition XML document held in the app settings.
        /// cbAssemblies_SelectionChanged asks it again for the full list.
        /// </summary>
        private PeltelinSignsXmlPosts fsp = null;
        /// <summary>
        /// Unfiltered post definitions loaded once in the constructor. Every area and width filter
        /// starts from this list.
        /// </summary>
        private List<PostDef> xmlPostDefs = null;
        /// <summary>
        /// Set to false after an assembly is chosen, so the drop-down close that follows keeps the
        /// drawing highlight. cbAssemblies_DropDownClosed sets it back to true after checking it.
        /// </summary>
        private bool clearHighlight = true;
        /// <summary>
        /// Side length in pixels of the square preview images, taken from spAll's width minus 10.
        /// It stays 0 until the first qualifying size change.
        /// </summary>
        private int imageWidth = 0;
        /// <summary>
        /// Name of the assembly last highlighted while hovering over the assembly list. It stops
        /// the highlight call from repeating as the mouse moves within one item.
        /// </summary>
        private string highlightedAssembly = "";
        /// <summary>
        /// Step text saved when a relocate starts. It is put back when a target location is picked
        /// or the location popup closes.
        /// </summary>
        private string lastStep = "";
        /// <summary>
        /// Only the value "Relocate" is tested. It switches the location buttons and their click
        /// handler into swap mode, and popupLocation_Closed sets it to "Normal".
        /// </summary>
        private string panelMode = "";
        /// <summary>
        /// Location key of the panel being moved during a relocate.
        /// </summary>
        private string relocateLocation = "";
        /// <summary>
        /// Held false only while buttonPanel_Click runs. The cascading post handlers it triggers
        /// then force default values from the first panel's state instead of keeping the user's
        /// choices.
        /// </summary>
        private bool IsAssemblyConfirmed = true;
        /// <summary>
        /// Set to true whenever a post lookup step finds no matching definition, or when a loaded
        /// post matches none. cbInstallation_SelectionChanged clears it first.
        /// </summary>
        private bool usingDefaultPostSettings = false;
        /// <summary>
        /// Alignment chosen through ImageAlignment_MouseDown. It stays null when the picked object
        /// is not an alignment.
        /// </summary>
        public Autodesk.Civil.DatabaseServices.Alignment selAlignment = null;

        #endregion Declarations

        #region ToolboxAssembly Constructor

        /// <summary>
        /// Loads the default settings XML, collects the location buttons, fills the application
        /// list and the search lists, and puts the control in View mode. The settings load comes
        /// first: if it fails, everything after it is skipped.
        /// </summary>
        public ToolboxAssembly()
        {
            // Any exception is only logged, so the control is left with whatever was set up before
            // the failing step.
            try
            {
                InitializeComponent();

                // The settings file is expected next to the executable. FileMode.Open throws when
                // it is missing, and control jumps to the catch below.
                var fileLocation = ApplicationFolders.AppExecutable;
                fileLocation += "\\SettingsDefault.xml";

                var xmlSerializer = new System.Xml.Serialization.XmlSerializer(typeof(DefaultSettings));
                using (var fileStream = new FileStream(fileLocation, FileMode.Open))
                {
                    // The deserialized defaults go into a static field, so other parts of the
                    // program see the same object.
                    ApplicationStartup.defaultsettings = (DefaultSettings)xmlSerializer.Deserialize(fileStream);
                }

                // Initialize the button List.
                btnLocations = new List<Button>();
                // The add order sets the scan order used by GetFreePosition, so reordering these
                // lines changes which spot is offered next.
                btnLocations.Add(btnF00);
                btnLocations.Add(btnF01);
                btnLocations.Add(btnF02);
                btnLocations.Add(btnF03);
                btnLocations.Add(btnF10);
                btnLocations.Add(btnF11);
                btnLocations.Add(btnF12);
                btnLocations.Add(btnF13);
                btnLocations.Add(btnF20);
                btnLocations.Add(btnF21);
                btnLocations.Add(btnF22);
                btnLocations.Add(btnF23);
                btnLocations.Add(btnF30);
                btnLocations.Add(btnF31);
                btnLocations.Add(btnF32);
                btnLocations.Add(btnF33);
                btnLocations.Add(btnF40);
                btnLocations.Add(btnF41);
                btnLocations.Add(btnF42);
                btnLocations.Add(btnF43);
                btnLocations.Add(btnB00);
                btnLocations.Add(btnB01);
                btnLocations.Add(btnB02);
                btnLocations.Add(btnB03);
                btnLocations.Add(btnB10);
                btnLocations.Add(btnB11);
                btnLocations.Add(btnB12);
                btnLocations.Add(btnB13);
                btnLocations.Add(btnB20);
                btnLocations.Add(btnB21);
                btnLocations.Add(btnB22);
                btnLocations.Add(btnB23);
                btnLocations.Add(btnB30);
                btnLocations.Add(btnB31);
                btnLocations.Add(btnB32);
                btnLocations.Add(btnB33);
                btnLocations.Add(btnB40);
                btnLocations.Add(btnB41);
                btnLocations.Add(btnB42);
                btnLocations.Add(btnB43);

                // DisableProcessing holds off dispatcher work such as layout while the items are
                // added. The using block resumes it at the end.
                using (Dispatcher.DisableProcessing())
                {
                    foreach (var app in PeltelinSigns.appSettings.GetApplications())
                    {
                        cbApp.Items.Add(app);
                    }
                }

                // Allow user to change the size manually if it's not in the xml.
                cbSize.IsEditable = true;
                cbSize.IsReadOnly = false;
                // An editable ComboBox raises TextChanged from its inner text box. Attaching the
                // handler for TextBoxBase.TextChangedEvent catches both typed sizes and picked
                // sizes, and both go into CurPanel.PanelSize.
                cbSize.AddHandler(TextBoxBase.TextChangedEvent, new TextChangedEventHandler(cbSize_TextChanged));

                var su = new SettingsUtility(false);
                // If folder settings were not loaded, regenerate them.
                if (!su.FolderSettingsWasLoaded())
                {
                    // When the folder settings are missing, they are rebuilt in this order, and
                    // the loaded flag is added last.
                    su.LoadFolderSettings();
                    su.LoadDefaultToolboxSettings();
                    su.AddDefaultsLoadedFlag();
                }
   
                // Both lists start as the full definition set. postDefFilter is later replaced by
                // filtered lists, while xmlPostDefs stays the full source.
                fsp = new PeltelinSignsXmlPosts(PeltelinSigns.appSettings.peltelinXmlDoc);
                xmlPostDefs = fsp.GetPostDefs();
                postDefFilter = fsp.GetPostDefs();

                // Only the first ten panel and post definitions are handed to the search list
                // views.
                lvPanels.ItemsSource = PeltelinSigns.appSettings.panelDefs.Take(10);
                lvPosts.ItemsSource = postDefFilter.Take(10);

 
                cbPanelState.ItemsSource = PeltelinSigns.appSettings.GetStateNames();
                cbPostState.ItemsSource = PeltelinSigns.appSettings.GetStateNames();

                AlignmentUtility.SetAlignmentNames(this);

                // The shared peltelinSigns object is the binding source. Setting Mode afterwards
                // lets the tbMode binding apply the View layout.
                DataContext = SignsApp.peltelinSigns;
                PeltelinSigns.Mode = "View";

                // Copies the cell path update setting into the user settings. It is not saved
                // here.
                Settings.Default.updateCellPaths = CheckCellFolderPaths.GetUpdateCellPathsValue;
                if (!Settings.Default.updateCellPaths) return;

                if (CheckCellFolderPaths.IsCustomGuidePathDefault && CheckCellFolderPaths.IsPanelBlockPathDefault && CheckCellFolderPaths.IsPostBlockPathDefault)
                    return;
            }
            catch (System.Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - {nameof(ToolboxAssembly)}: {ex.Message}");
            }
        }

        #endregion ToolboxAssembly Constructor

        #region User Events

        /// <summary>
        /// Button to manually select an assembly.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void ImageSelectAssembly_MouseDown(object sender, RoutedEventArgs e)
        {
            // Clears the selection first and then selects by exact name. A match raises
            // cbAssemblies_SelectionChanged to load the assembly, and then the Edit layout is
            // applied.
            string assemblyName;
            if (PromptUserForAssembly(out assemblyName))
            {
                cbAssemblies.SelectedItem = null;
                if (PeltelinSigns.Assemblies.Any(a => a.Name == assemblyName)) cbAssemblies.SelectedItem = PeltelinSigns.Assemblies.First(a => a.Name == assemblyName);
                if (cbAssemblies.SelectedItem != null) SetModeEdit();
            }
        }

        /// <summary>
        /// Asks the user to pick an entity in the drawing and reports through assemblyName whether
        /// it belongs to an assembly. The document is locked because the call comes from the panel
        /// rather than from a command, and the pick runs inside a transaction on that document.
        /// </summary>
        public bool PromptUserForAssembly(out string assemblyName)
        {
            assemblyName = string.Empty;

            Autodesk.AutoCAD.ApplicationServices.Document doc = Active.Document;

            using (doc.LockDocument())
            {
                using (Transaction trans = Active.Document.TransactionManager.StartTransaction())
                {
                    string message = "Select an assembly";
                    SelectedEntity selEntity = PromptForEntityEndingEventHandler.GetEntity(doc, trans, message);
                    // A null result covers both a cancelled pick and an object that could not be
                    // processed.
                    if (selEntity is null)
                    {
                        Active.InfoMessage("No entity selected, or selected entity could not be processed.");
                        return false;
                    }

                    // Returning from inside the using blocks disposes the transaction without a
                    // commit; only reads happen here.
                    if (PeltelinSigns.GetAssemblyName(selEntity.SelectedObject.Id, out assemblyName))
                    {
                        Active.InfoMessage($@"Selected assembly: {assemblyName}");
                        return true;
                    }

                    Active.InfoMessage("Selected entity is not an assembly.");
                    trans.Commit();
                }
            }

            // Reached only when GetAssemblyName reported false. It returns whatever that call left
            // in the out value.
            return !string.IsNullOrEmpty(assemblyName);
        }

        /// <summary>
        /// Button to manually add a new assembly.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void buttonNew_Click(object sender, RoutedEventArgs e)
        {
            // Starts a new assembly with a fresh current panel, an automatic name, the "Panel and
            // Post" structure and the current time.
            try
            {
                tbStep.Text = "Set assembly settings.";
                ToolboxCommon.HighlightStep(tbStep, "Foreground.Color");

                // Create a new curAssembly.
                PeltelinSigns.CurAssembly = new SignAssembly();

                PeltelinSigns.CurPanel = new SignPanel();

                // Changing Mode makes the tbMode binding call SetModeCreate. The assembly must
                // already be replaced at this point, because that layout code reads CurAssembly.
                PeltelinSigns.Mode = "Create";

                PeltelinSigns.CurAssembly.Name = PeltelinSigns.GetAssemblyNameAuto();
                PeltelinSigns.CurAssembly.Structure = "Panel and Post";
                PeltelinSigns.CurAssembly.CreatedTime = DateTime.Now;

                // Passing false to SetTabView moves the shared view away from its view state while
                // the new assembly is built.
                SignsApp.peltelinSigns.SetTabView(false);
                RefreshPreviews();
            }
            catch (System.Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - {nameof(buttonNew_Click)}: {ex.Message}");
            }
        }

        /// <summary>
        /// Save current settings to assembly and display panel/post expanders.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void buttonAssembly_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // result collects every failed check, so all missing fields are highlighted
                // together before the method returns.
                bool result = false;
                string specialRequirements = "";

                if (string.IsNullOrWhiteSpace(tbAssemblyName.Text))
                {
                    result = true;
                    ToolboxCommon.HighlightStep(lblAssemblyName, "Foreground.Color", false);
                }

                // Only spaces inside the name count, because Trim runs first. "Sign1 " passes,
                // while "Sign 1" fails with the special message.
                if (tbAssemblyName.Text.Trim().Contains(" "))
                {
                    result = true;
                    specialRequirements = "Remove spaces from name.";
                    ToolboxCommon.HighlightStep(lblAssemblyName, "Foreground.Color", false);
                }


                if (string.IsNullOrWhiteSpace(cbJustification.Text))
                {
                    result = true;
                    ToolboxCommon.HighlightStep(lblJustification, "Foreground.Color", false);
                }

                if (string.IsNullOrWhiteSpace(cbStructure.Text))
                {
                    result = true;
                    ToolboxCommon.HighlightStep(lblStructure, "Foreground.Color", false);
                }

                if (result)
                {
                    tbStep.Text = "Set required fields before continuing.";
                    // A name-space problem replaces the generic message, so it is the one the user
                    // sees.
                    if (specialRequirements.Trim().Length > 0) tbStep.Text = specialRequirements;
                    ToolboxCommon.HighlightStep(tbStep, "Foreground.Color", false);
                    return;
                }

                // In Edit mode the assembly's own name is already in the list, so the duplicate
                // check runs only outside Edit. The check ignores case: "SIGN1" clashes with
                // "sign1".
                if (PeltelinSigns.Mode != "Edit")
                {
                    if (PeltelinSigns.Assemblies.Any(a => a.Name.ToLower() == tbAssemblyName.Text.ToLower()))
                    {
                        ToolboxCommon.HighlightStep(lblAssemblyName, "Foreground.Color", false);
                        tbStep.Text = "Name already exists.";
                        ToolboxCommon.HighlightStep(tbStep, "Foreground.Color", false);
                        return;
                    }
                }

                // A post-only assembly skips the panel section and goes straight to post options.
                // Installations come from whatever postDefFilter holds at this moment.
                if (PeltelinSigns.CurAssembly.IsPostOnly)
                {
                    SetPanelModeEdit(false);
                    SetPostModeEdit(true);

                    expPanel.Visibility = Visibility.Collapsed;
                    buttonSignPlacement.Visibility = Visibility.Collapsed;
                    buttonPostPlacement.Visibility = Visibility.Visible;

                    cbInstallation.Items.Clear();
                    foreach (var installation in postDefFilter.Select(a => a.Installation).Distinct().ToList())
                        cbInstallation.Items.Add(installation);
                }
                else
                {
                    expAssembly.IsEnabled = true;
                    expAssembly.IsExpanded = false;
                    expAssembly.Visibility = Visibility.Visible;

                    SetPanelModeEdit(true);
                    SetPostModeEdit(false);

                    expPlacement.Visibility = Visibility.Collapsed;

                    // A panel-only assembly gets a new, empty post, and the post preview is
                    // refreshed to match.
                    if (PeltelinSigns.CurAssembly.IsPanelOnly)
                    {
                        PeltelinSigns.CurAssembly.Post = new SignPost();
                        RefreshPreviewPost();
                    }


                    // The button caption and the step text follow the panel count, so adding a
                    // first panel and adding a later one read differently.
                    if (PeltelinSigns.CurAssembly.Panels.Count == 0)
                    {
                        tbStep.Text = "Add first panel.";
                        buttonAddPanel.Content = "Add First Panel";
                    }
                    else
                    {
                        tbStep.Text = "Add next panel or confirm assembly.";
                        buttonAddPanel.Content = "Add Next Panel";
                    }
                    ToolboxCommon.HighlightStep(tbStep, "Foreground.Color");
                }
            }
            catch (System.Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - {nameof(buttonAssembly_Click)}: {ex.Message}");
            }
        }

        /// <summary>
        /// Save current panel settings to the assembly and display post expanders.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void buttonPanel_Click(object sender, RoutedEventArgs e)
        {
            // Clearing the flag before any selection changes makes the installation, mounting,
            // sign type and option handlers fall back to the first panel's state defaults. The
            // finally block restores it even after an early return or an exception.
            IsAssemblyConfirmed = false;
            try
            {
                // Posts are chosen by panel area and width, so at least one panel is needed first.
                if (PeltelinSigns.CurAssembly.Panels.Count == 0)
                {
                    tbStep.Text = "Add at least one panel to assembly.";
                    ToolboxCommon.HighlightStep(tbStep, "Foreground.Color", false);
                    return;
                }

                // Update alignments list, it was changed on assembly creation time
                AlignmentUtility.SetAlignmentNames(this);


                tbStep.Text = "Set post options.";
                ToolboxCommon.HighlightStep(tbStep, "Foreground.Color");

                // A definition is kept only if both area and width pass InRange. For example, an
                // area of 12 against AreaMin 10 ">" and AreaMax 20 "<" passes, while an area of 10
                // fails the exclusive lower bound.
                postDefFilter = xmlPostDefs.Where(a => InRange(PeltelinSigns.CurAssembly.Area, a.AreaMin, a.AreaMax, a.AreaMinType, a.AreaMaxType)
                                               && InRange(PeltelinSigns.CurAssembly.Width, a.WidthMin, a.WidthMax, a.WidthMinType, a.WidthMaxType)
                ).ToList();

                cbInstallation.Items.Clear();
                using (Dispatcher.DisableProcessing())
                {
                    foreach (var installation in postDefFilter.Select(a => a.Installation).Distinct().ToList())
                        cbInstallation.Items.Add(installation);

                    // The default installation comes from the first default entry whose state
                    // contains the first panel's state, ignoring case. If it is not in the list it
                    // is added, so it can always be selected.
                    var result = new PeltelinSignsXmlPosts();
                    var lstPostDefaults = result.GetPostDefaults;
                    var defaultInstallation = lstPostDefaults.FirstOrDefault(x => x.state.ToLower().Contains(PeltelinSigns.CurAssembly.Panels[0].State.ToLower())).installation;
                    if (!cbInstallation.Items.Contains(defaultInstallation)) cbInstallation.Items.Add(defaultInstallation);
                    // Selecting it raises cbInstallation_SelectionChanged while
                    // IsAssemblyConfirmed is still false, which pushes defaults down the rest of
                    // the post chain.
                    cbInstallation.SelectedItem = defaultInstallation;
                }

                expAssembly.IsEnabled = true;
                expAssembly.IsExpanded = false;
                expAssembly.Visibility = Visibility.Visible;

                SetPanelModeEdit(expanded: false);
                SetPostModeEdit(true);

                expPlacement.Visibility = Visibility.Collapsed;
            }
            catch (Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - {nameof(buttonPanel_Click)}: {ex.Message}");
            }
            finally
            {
                IsAssemblyConfirmed = true;
            }
        }

        /// <summary>
        /// Selects entry in comboBox, and appends it first if it is missing. Items.Add returns the
        /// new index, so both branches produce an index to select. For items {"A","B"} and entry
        /// "C", "C" is added at index 2 and selected. A blank entry clears the selection instead.
        /// </summary>
        private void AddAndSetToComboBox(string entry, ComboBox comboBox)
        {
            if (string.IsNullOrWhiteSpace(entry))
            {
                comboBox.SelectedItem = null;
            }
            else
            {
                comboBox.SelectedIndex = comboBox.Items.Contains(entry) ? comboBox.Items.IndexOf(entry) : comboBox.Items.Add(entry);
            }
        }

        /// <summary>
        /// Tests value against a definition's bounds. When both bounds are 0 there is no limit. A
        /// minType of "&gt;" makes the lower bound exclusive, and any other text makes it
        /// inclusive. A maxType of "&lt;" does the same for the upper bound. With min 10 "&gt;" and
        /// max 20 "&lt;=", a value of 10 fails and 20 passes. An exception is logged and counts as
        /// out of range.
        /// </summary>
        private bool InRange(double value, int min, int max, string minType, string maxType)
        {
            try
            {
                if (min == 0 && max == 0) return true;
                
                if (minType == ">")
                {
                    if (value <= min) return false;
                }
                else
                {
                    if (value < min) return false;
                }

                if (maxType == "<")
                {
                    if (value >= max) return false;
                }
                else
                {
                    if (value > max) return false;
                }
                return true;

            }
            catch (System.Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - {nameof(InRange)}: {ex.Message}");
            }
            return false;
        }

        /// <summary>
        /// Save current post settings to the assembly and display placements expander.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void buttonPost_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // As in buttonAssembly_Click, every empty field is marked before the method stops.
                bool result = false;

                if (string.IsNullOrWhiteSpace(cbInstallation.Text))
                {
                    result = true;
                    ToolboxCommon.HighlightStep(lblInstallation, "Foreground.Color", false);
                }

                if (string.IsNullOrWhiteSpace(cbMounting.Text))
                {
                    result = true;
                    ToolboxCommon.HighlightStep(lblMounting, "Foreground.Color", false);
                }

                if (string.IsNullOrWhiteSpace(cbPostState.Text))
                {
                    result = true;
                    ToolboxCommon.HighlightStep(lblPostState, "Foreground.Color", false);
                }

                if (string.IsNullOrWhiteSpace(cbSignType.Text))
                {
                    result = true;
                    ToolboxCommon.HighlightStep(lblSignType, "Foreground.Color", false);
                }

                if (string.IsNullOrWhiteSpace(cbOption.Text))
                {
                    result = true;
                    ToolboxCommon.HighlightStep(lblOption, "Foreground.Color", false);
                }

                if (result)
                {
                    tbStep.Text = "Set required fields before continuing.";
                    ToolboxCommon.HighlightStep(tbStep, "Foreground.Color", false);
                    return;
                }

                // The alignment list is reloaded before placement, so alignments added to the
                // drawing since the last load can be chosen.
                AlignmentUtility.SetAlignmentNames(this);

                expAssembly.IsEnabled = true;
                expAssembly.IsExpanded = false;
                expAssembly.Visibility = Visibility.Visible;

                expPanel.IsEnabled = true;
                expPanel.IsExpanded = false;
                expPanel.Visibility = Visibility.Visible;

                expPost.IsEnabled = true;
                expPost.IsExpanded = false;
                expPost.Visibility = Visibility.Visible;

                expPostPayItems.IsEnabled = true;
                expPostPayItems.IsExpanded = false;
                expPostPayItems.Visibility = Visibility.Visible;

                // Each section is shown collapsed except placement, which is expanded as the next
                // step.
                expPlacement.IsEnabled = true;
                expPlacement.IsExpanded = true;
                expPlacement.Visibility = Visibility.Visible;

                // The placement buttons follow the structure: post-only assemblies place just the
                // post, and assemblies with panels and a post get both buttons.
                if (PeltelinSigns.CurAssembly.IsPostOnly)
                {
                    buttonSignPlacement.Visibility = Visibility.Collapsed;
                    buttonPostPlacement.Visibility = Visibility.Visible;
                    tbStep.Text = "Place post.";
                }
                else
                {
                    buttonSignPlacement.Visibility = Visibility.Visible;
                    if (PeltelinSigns.CurAssembly.IsPanelAndPost)
                        buttonPostPlacement.Visibility = Visibility.Visible;
                    else
                        buttonPostPlacement.Visibility = Visibility.Collapsed;
                    tbStep.Text = "Place panel(s) and post.";
                }
                ToolboxCommon.HighlightStep(tbStep, "Foreground.Color");

            }
            catch (System.Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - {nameof(buttonPost_Click)}: {ex.Message}");
            }
        }

        /// <summary>
        /// Assemble the post and panels.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void buttonSignPlacement_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // A blank angle is filled with "0.0". Any other text must parse as a double in the
                // current culture, or placement stops and the angle label is marked.
                if (string.IsNullOrWhiteSpace(tbAngle.Text)) tbAngle.Text = "0.0";
                else
                {
                    if (!double.TryParse(tbAngle.Text, out var result))
                    {
                        ToolboxCommon.HighlightStep(lblAngle, "Foreground.Color", false);
                        tbStep.Text = "Set angle before continuing.";
                        ToolboxCommon.HighlightStep(tbStep, "Foreground.Color", false);
                        return;
                    }
                }

                // An empty display name defaults to the assembly name. Each panel is then stamped
                // with the assembly name before drawing starts.
                if (string.IsNullOrWhiteSpace(PeltelinSigns.CurAssembly.DisplayName)) PeltelinSigns.CurAssembly.DisplayName = PeltelinSigns.CurAssembly.Name;
                foreach (var panel in PeltelinSigns.CurAssembly.Panels) panel.AssemblyName = PeltelinSigns.CurAssembly.Name;

                // The placement guide is cleared before the drawing command is queued. The
                // trailing newline submits the command string.
                PlacementGuide.ClearCommand();
                Active.AcadDocument.PostCommand("FDOTDRAWPANELENT\n");
            }
            catch (System.Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - {nameof(buttonSignPlacement_Click)}: {ex.Message}");
            }
        }

        /// <summary>
        /// Assemble just the post.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void buttonPostPlacement_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Uses the same angle check as buttonSignPlacement_Click, but posts a different
                // command and does not stamp panel names.
                if (string.IsNullOrWhiteSpace(tbAngle.Text)) tbAngle.Text = "0.0";
                else
                {
                    if (!double.TryParse(tbAngle.Text, out var result))
                    {
                        ToolboxCommon.HighlightStep(lblAngle, "Foreground.Color", false);
                        tbStep.Text = "Set angle before continuing.";
                        ToolboxCommon.HighlightStep(tbStep, "Foreground.Color", false);
                        return;
                    }
                }

                PlacementGuide.ClearCommand();
                Active.AcadDocument.PostCommand("FDOTDRAWPOSTENT\n");
            }
            catch (System.Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - {nameof(buttonPostPlacement_Click)}: {ex.Message}");
            }
        }

        /// <summary>
        /// Handles a click on a location button in the location popup, and the result depends on
        /// the panel mode and the assembly mode.
        /// </summary>
        private void buttonLocationSelect_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                popupLocation.IsOpen = false;
                var btn = (Button)sender;
                var location = btn.Content.ToString();
                // In relocate mode the moving panel takes the clicked location. Any panel already
                // there takes the old location, so moving from F(0,0) onto an occupied spot swaps
                // the two.
                if (panelMode == "Relocate")
                {
                    tbStep.Text = lastStep;
                    if (PeltelinSigns.CurAssembly.Panels.Any(a => a.Location == relocateLocation))
                    {
                        var curpanel = PeltelinSigns.CurAssembly.Panels.First(a => a.Location == relocateLocation);
                        SignPanel panel = null;
                        if (PeltelinSigns.CurAssembly.Panels.Any(a => a.Location == location)) panel = PeltelinSigns.CurAssembly.Panels.First(a => a.Location == location);
                        curpanel.Location = location;
                        if (panel != null) panel.Location = relocateLocation;
                        PeltelinSigns.CurPanel = curpanel;
                        RefreshPreviewPanel();
                        RefreshPreviewAssembly();
                    }
                }
                else if (PeltelinSigns.Mode == "View")
                {
                    PeltelinSigns.CurPanel = PeltelinSigns.CurAssembly.Panels.First(a => a.Location == location);
                    RefreshPreviewPanel();
                }
                else if (PeltelinSigns.Mode == "Create" || PeltelinSigns.Mode == "Edit")
                {
                    // While creating or editing, clicking an occupied spot makes that panel
                    // current. Clicking an empty spot moves the current unsaved panel there.
                    if (PeltelinSigns.CurAssembly.Panels.Any(a => a.Location == location)) PeltelinSigns.CurPanel = PeltelinSigns.CurAssembly.Panels.First(a => a.Location == location);
                    else
                    {
                        PeltelinSigns.CurPanel.Location = location;
                        tbLocation.Text = location;
                    }
                    RefreshPreviewPanel();
                }
            }
            catch (System.Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - {nameof(buttonLocationSelect_Click)}: {ex.Message}");
            }
        }

        private void buttonPanelSearch_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                popupPanelSearch.IsOpen = true;
            }
            catch (System.Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - {nameof(buttonPanelSearch_Click)}: {ex.Message}");
            }
        }

        /// <summary>
        /// The handler is attached to list view items, so sender is the clicked ListViewItem and
        /// its Content is the PanelDef.
        /// </summary>
        private void lvPanels_MouseClick(object sender, MouseButtonEventArgs e)
        {
            try
            {
                if (sender == null) return;
                popupPanelSearch.IsOpen = false;
                var lvi = (ListViewItem)sender;
                var item = (PanelDef)lvi.Content;

                // Order matters: app, then class, then name. Each list is rebuilt by the previous
                // combo's selection handler, and the name loop below searches cbName's items as
                // they stand.
                cbApp.Text = item.App;
                cbClass.Text = item.ClassName;
                // The first entry whose name part equals the panel name is selected.
                for (int i = 0; i < cbName.Items.Count; i++)
                {
                    if (cbName.Items[i].ToString().Split('[')[0].Trim() == item.PanelName.Trim())
                    {
                        cbName.Text = cbName.Items[i].ToString();
                        break;
                    }
                }
            }
            catch (System.Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - {nameof(lvPanels_MouseClick)}: {ex.Message}");
            }
        }

        private void buttonAddPanel_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                var result = false;

                // The six field checks apply only where the current panel's FieldsUsed flag,
                // indexed 0 to 5, marks that field as needed.
                if (string.IsNullOrWhiteSpace(tbLocation.Text)) { result = true; ToolboxCommon.HighlightStep(lblLocation, "Foreground.Color", false); }
                if (string.IsNullOrWhiteSpace(cbApp.Text)) { result = true; ToolboxCommon.HighlightStep(lblApp, "Foreground.Color", false); }
                if (string.IsNullOrWhiteSpace(cbClass.Text)) { result = true; ToolboxCommon.HighlightStep(lblClass, "Foreground.Color", false); }
                if (string.IsNullOrWhiteSpace(cbName.Text)) { result = true; ToolboxCommon.HighlightStep(lblName, "Foreground.Color", false); }
                if (string.IsNullOrWhiteSpace(cbPanelState.Text)) { result = true; ToolboxCommon.HighlightStep(lblPanelState, "Foreground.Color", false); }
                if (PeltelinSigns.CurPanel.FieldsUsed[0] && string.IsNullOrWhiteSpace(tbField1.Text)) { result = true; ToolboxCommon.HighlightStep(lblField1, "Foreground.Color", false); }
                if (PeltelinSigns.CurPanel.FieldsUsed[1] && string.IsNullOrWhiteSpace(tbField2.Text)) { result = true; ToolboxCommon.HighlightStep(lblField2, "Foreground.Color", false); }
                if (PeltelinSigns.CurPanel.FieldsUsed[2] && string.IsNullOrWhiteSpace(tbField3.Text)) { result = true; ToolboxCommon.HighlightStep(lblField3, "Foreground.Color", false); }
                if (PeltelinSigns.CurPanel.FieldsUsed[3] && string.IsNullOrWhiteSpace(tbField4.Text)) { result = true; ToolboxCommon.HighlightStep(lblField4, "Foreground.Color", false); }
                if (PeltelinSigns.CurPanel.FieldsUsed[4] && string.IsNullOrWhiteSpace(tbField5.Text)) { result = true; ToolboxCommon.HighlightStep(lblField5, "Foreground.Color", false); }
                if (PeltelinSigns.CurPanel.FieldsUsed[5] && string.IsNullOrWhiteSpace(tbField6.Text)) { result = true; ToolboxCommon.HighlightStep(lblField6, "Foreground.Color", false); }

                if (result)
                {
                    tbStep.Text = "Set required fields before continuing.";
                    ToolboxCommon.HighlightStep(tbStep, "Foreground.Color", false);
                    return;
                }

                // Remove any existing panel with the same location.
                if (PeltelinSigns.CurAssembly.Panels.Any(a => a.Location == PeltelinSigns.CurPanel.Location)) PeltelinSigns.CurAssembly.Panels.Remove(PeltelinSigns.CurAssembly.Panels.First(a => a.Location == PeltelinSigns.CurPanel.Location));
                // Set location button to reflect green(set).
                var btn = btnLocations.Find(a => a.Content.ToString() == tbLocation.Text);
                // The green border marks the spot as taken. GetFreePosition below reads it, so the
                // spot just filled is skipped.
                btn.BorderBrush = Brushes.Green;
                // Add the new panel.
                PeltelinSigns.CurAssembly.Panels.Add(PeltelinSigns.CurPanel);

                var panelLocation = PeltelinSigns.CurPanel.Location;
                var panelClass = PeltelinSigns.CurPanel.PanelClass;

                // Clear and get next panel location.
                PeltelinSigns.CurPanel = new SignPanel();
                // The next panel keeps the class of the one just added and is given the next free
                // location, which may be null when every button is taken.
                PeltelinSigns.CurPanel.PanelClass = panelClass;
                PeltelinSigns.CurPanel.Location = GetFreePosition(panelLocation);

                if (PeltelinSigns.CurAssembly.Panels.Count == 0)
                {
                    tbStep.Text = "Add first panel.";
                    buttonAddPanel.Content = "Add First Panel";
                }
                else
                {
                    tbStep.Text = "Add next panel or confirm assembly.";
                    buttonAddPanel.Content = "Add Next Panel";
                }
                ToolboxCommon.HighlightStep(tbStep, "Foreground.Color");

                RefreshPreviewAssembly();
            }
            catch (System.Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - {nameof(buttonAddPanel_Click)}: {ex.Message}");
            }
        }

        private void cbApp_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            try
            {
                // The class text is saved before the list is cleared, so it can be chosen again if
                // the new app also offers that class.
                var text = cbClass.SelectedItem == null ? string.Empty : cbClass.SelectedItem.ToString();

                cbClass.Items.Clear();
                if (cbApp.SelectedItem == null) return;
                using (Dispatcher.DisableProcessing())
                {
                   
                    foreach (var c in PeltelinSigns.appSettings.GetClasses(cbApp.SelectedItem.ToString()))
                    {
                        cbClass.Items.Add(c);
                    }

                    if (!string.IsNullOrEmpty(text) && cbClass.Items.Contains(text)) cbClass.Text = text;
                }

                // Only a user-driven change, with the box focused or open, resets the panel size
                // and state. Programmatic changes such as lvPanels_MouseClick leave them alone.
                if (cbApp.IsFocused || cbApp.IsDropDownOpen)
                {
                    PeltelinSigns.CurPanel.PanelSize = string.Empty;
                    cbPanelState.SelectedItem = null;
                }
            }
            catch (System.Exception ex)
            {
                LogUtility.LogEx(ex);
            }
        }

        private void cbClass_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            try
            {
                // The name list is cleared even when no class is selected, so a cleared class
                // leaves no stale names.
                cbName.Items.Clear();
                if (cbClass.SelectedItem == null) return;
                using (Dispatcher.DisableProcessing())
                {
                    var searchText = new List<string>();

                    var appText = cbApp.SelectedItem.ToString();
                    var classText = cbClass.SelectedItem.ToString();
                    var appNames = PeltelinSigns.appSettings.GetPanelNameDefs(appText, classText);

                    // Each entry is shown as "name [description]". cbName_SelectionChanged and
                    // lvPanels_MouseClick split it back on '['.
                    foreach (var pnd in appNames)
                        searchText.Add($"{pnd.PanelName} [{pnd.PanelDesc}]");

                    // The entries are ordered with NaturalStringComparer before display.
                    searchText = searchText.OrderBy(x => x, new NaturalStringComparer()).ToList();

                    foreach (var name in searchText)
                    {
                        cbName.Items.Add(name);
                    }
                }
                if (cbClass.IsFocused || cbClass.IsDropDownOpen)
                {
                    PeltelinSigns.CurPanel.PanelSize = string.Empty;
                    cbPanelState.SelectedItem = null;
                }
            }
            catch (System.Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - {nameof(cbClass_SelectionChanged)}: {ex.Message}");
            }
        }

        private void cbName_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // SelectionChanged can fire while the XAML is still loading, before the other controls
            // exist. The IsInitialized check skips those calls.
            if (!IsInitialized) return;
            try
            {
                cbSize.Items.Clear();
                if (cbName.SelectedItem == null)
                {
                    imgPanel.Source = null;
                    gbPanel.Visibility = Visibility.Collapsed;
                    return;
                }

                var cbNameText = cbName.SelectedItem.ToString();
                var cbNameDesc = string.Empty;

                // "Stop [Red]" becomes the name "Stop" and the description "[Red]". Text after a
                // second '[' is dropped, and a name with no '[' is kept whole with an empty
                // description.
                var splitName = cbName.SelectedItem.ToString().Split('[');
                if (splitName.Length > 1)
                {
                    cbNameText = splitName[0].Trim();
                    cbNameDesc = "[" + splitName[1].Trim();
                }

                // The definition is matched on trimmed app, class and name. When none matches, the
                // size list stays empty.
                var sizes = PeltelinSigns.appSettings.panelDefs.Find(
                    a => a.App.Trim() == cbApp.SelectedItem.ToString().Trim() &&
                         a.ClassName.Trim() == cbClass.SelectedItem.ToString().Trim() &&
                         a.PanelName.Trim() == cbNameText.Trim());

                PeltelinSigns.CurPanel.PanelNameDesc = cbName.SelectedItem.ToString();
                PeltelinSigns.CurPanel.PanelName = cbNameText;

                if (splitName.Length > 1)
                {
                    PeltelinSigns.CurPanel.PanelDescription = cbNameDesc;
                }

                if (sizes != null)
                {
                    using (Dispatcher.DisableProcessing())
                    {
                        foreach (var size in sizes.Sizes) cbSize.Items.Add(size);
                        // A matched definition with no sizes gets a single "N/A" entry, so the
                        // size box is never empty for a known panel.
                        if (cbSize.Items.Count == 0) cbSize.Items.Add("N/A");
                    }
                }

                if (cbName.IsFocused || cbName.IsDropDownOpen)
                {
                    PeltelinSigns.CurPanel.PanelSize = string.Empty;
                    cbPanelState.SelectedItem = null;
                }

                RefreshPreviewPanel();
            }
            catch (System.Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - {nameof(cbName_SelectionChanged)}: {ex.Message}");
            }
        }

        /// <summary>
        /// Runs for every text change in the editable size box, including changes made by
        /// selection, and keeps CurPanel.PanelSize equal to the visible text.
        /// </summary>
        private void cbSize_TextChanged(object sender, TextChangedEventArgs e)
        {
            ComboBox cb = sender as ComboBox;

            PeltelinSigns.CurPanel.PanelSize = cb.Text;
        }

        private void buttonPostSearch_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                popupPostSearch.IsOpen = true;
            }
            catch (System.Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - {nameof(buttonPostSearch_Click)}: {ex.Message}");
            }
        }

        /// <summary>
        /// Copies every field of the clicked post definition into the post boxes. Each text change
        /// can cascade through the selection handlers below.
        /// </summary>
        private void lvPosts_MouseClick(object sender, MouseButtonEventArgs e)
        {
            try
            {
                if (sender == null) return;
                popupPostSearch.IsOpen = false;
                var lvi = (ListViewItem)sender;
                var item = (PostDef)lvi.Content;

                cbInstallation.Text = item.Installation;
                cbMounting.Text = item.Mounting;
                cbPostState.Text = item.State;
                cbSignType.Text = item.SignType;
                cbOption.Text = item.Option;
                tbPayItem.Text = item.PayItem;
            }
            catch (System.Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - {nameof(lvPanels_MouseClick)}: {ex.Message}");
            }
        }

        private void cbInstallation_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (!IsInitialized) return;
            // Cleared first, so the flag shows only whether this pass, or a step after it, fell
            // back to defaults.
            usingDefaultPostSettings = false;
            try
            {
                cbMounting.Items.Clear();
                if (cbInstallation.SelectedItem == null)
                {
                    LogUtility.Log("cbInstallation is Null");
                    return;
                }

                // Installation is matched exactly here, while the later steps use substring
                // matching.
                var mountings = postDefFilter.Where(a => a.Installation == cbInstallation.SelectedItem.ToString()).Select(a => a.Mounting).Distinct().ToList();
                if (mountings.Count == 0) usingDefaultPostSettings = true;

                using (Dispatcher.DisableProcessing())
                {
                    cbMounting.Items.Clear();
                    foreach (var m in mountings) cbMounting.Items.Add(m);

                    // If no mountings were found, use the default mounting type from the xml.
                    if (!IsAssemblyConfirmed || cbMounting.Items.Count == 0)
                    {
                        var result = new PeltelinSignsXmlPosts();
                        var lstPostDefaults = result.GetPostDefaults;
                        // Like the sibling default lookups, this one is a lower-case substring
                        // match on the state.
                        var defaultMount = lstPostDefaults.FirstOrDefault(x => x.state.ToLower().Contains(PeltelinSigns.CurAssembly.Panels[0].State.ToLower())).mounting;
                        if (!cbMounting.Items.Contains(defaultMount)) cbMounting.Items.Add(defaultMount);
                        cbMounting.SelectedItem = defaultMount;
                    }


                }

            }
            catch (System.Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - {nameof(cbInstallation_SelectionChanged)}: {ex.Message}");
                LogUtility.LogEx(ex);
            }
        }

        /// <summary>
        /// Fills a combo box with options and selects selectedOption, ignoring case. When no option
        /// matches, a message box names the value as an invalid default instead of selecting
        /// anything.
        /// </summary>
        private void InitializeComboBox(ComboBox comboBox, List<string> options, string selectedOption)
        {
            comboBox.Items.Clear();
            foreach (var option in options)
                comboBox.Items.Add(option);
            var existingOption = options.FirstOrDefault(a => a.Equals(selectedOption, StringComparison.OrdinalIgnoreCase));
            if (existingOption != null)
            {
                comboBox.SelectedItem = existingOption;
            }
            else
            {
                System.Windows.MessageBox.Show($@"Invalid default option: ""{selectedOption}"" in Peltelin.Signs.xml", "Error", MessageBoxButton.OK, MessageBoxImage.Error);
            }
        }
        

        /// <summary>
        /// Does not build a list of its own; it hands straight to cbPostState_SelectionChanged, so
        /// a mounting change also rebuilds sign types.
        /// </summary>
        private void cbMounting_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (!IsInitialized) 
                return;

            if (cbInstallation.SelectedItem == null)
                return;

            try
            {
                // Before confirmation, the post state follows the first panel's state in upper
                // case.
                if (!IsAssemblyConfirmed)
                {
                    PeltelinSigns.CurAssembly.Post.State = PeltelinSigns.CurAssembly.Panels[0].State.ToUpper();
                }

                cbPostState_SelectionChanged(sender, e);                
            }
            catch (Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - {nameof(cbMounting_SelectionChanged)}: {ex.Message}");
                LogUtility.LogEx(ex);
            }
        }

        private void cbPostState_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (!IsInitialized) return;
            if (cbInstallation.SelectedItem == null || cbMounting.SelectedItem == null || cbPostState.SelectedItem == null) return;
            try
            {
                // Each filter is a case-insensitive substring test, so a selected value "A" also
                // keeps definitions whose field is "AB". Only distinct sign types are listed.
                var signTypes = postDefFilter.Where(a => a.Installation.ToLower().Contains(cbInstallation.SelectedItem.ToString().ToLower()) && a.Mounting.ToLower().Contains(cbMounting.SelectedItem.ToString().ToLower()) && a.State.ToLower().Contains(cbPostState.SelectedItem.ToString().ToLower())).Select(a => a.SignType).Distinct().ToList();
                if (signTypes.Count == 0)
                {
                    usingDefaultPostSettings = true;
                }

                using (Dispatcher.DisableProcessing())
                {
                    cbSignType.Items.Clear();
                    foreach (var signtype in signTypes) cbSignType.Items.Add(signtype);

                    // Before confirmation, or when nothing matched, the default sign type for the
                    // first panel's state is added if missing and selected. That raises
                    // cbSignType_SelectionChanged.
                    if (!IsAssemblyConfirmed || cbSignType.Items.Count == 0)
                    {
                        var result = new PeltelinSignsXmlPosts();
                        var lstPostDefaults = result.GetPostDefaults;

                        // The default needs Panels[0], so a post-only assembly with no panels
                        // keeps the plain filtered list.
                        if (PeltelinSigns.CurAssembly.Panels.Count > 0)
                        {
                            var defaultPost = lstPostDefaults.FirstOrDefault(x => x.state.ToLower().Contains(PeltelinSigns.CurAssembly.Panels[0].State.ToLower())).signtype;
                            if (!cbSignType.Items.Contains(defaultPost)) cbSignType.Items.Add(defaultPost);
                            cbSignType.SelectedItem = defaultPost;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - {nameof(cbPostState_SelectionChanged)}: {ex.Message}");
                LogUtility.LogEx(ex);
            }
        }

        private void cbSignType_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            try
            {
                if ((cbInstallation.SelectedItem == null) || (cbMounting.SelectedItem == null) || (cbPostState.SelectedItem == null) || (cbSignType.SelectedItem == null)) return;

                // Uses the same substring filter as the sign type step, now also on the selected
                // sign type, and lists the distinct options.
                var options = postDefFilter.Where(a =>       a.Installation.ToLower().Contains    (cbInstallation.SelectedItem.ToString().ToLower())              && 
                                                       a.Mounting.ToLower().Contains         (cbMounting.SelectedItem.ToString().ToLower())                   &&
                                                       a.State.ToLower().Contains            (cbPostState.SelectedItem.ToString().ToLower())                  &&
                                                       a.SignType.ToLower().Contains         (cbSignType.SelectedItem.ToString().ToLower())           ).Select(a => a.Option).Distinct().ToList();

                if (options.Count == 0)
                {
                    usingDefaultPostSettings = true;
                }

                using (Dispatcher.DisableProcessing())
                {
                    cbOption.Items.Clear();
                    foreach (var o in options) cbOption.Items.Add(o);

                    // When the flag or the empty result calls for it, the default option is
                    // selected. That raises cbOptions_SelectionChanged to resolve the final
                    // definition.
                    if (!IsAssemblyConfirmed || options.Count == 0)
                    {
                        var result = new PeltelinSignsXmlPosts();
                        var lstPostDefaults = result.GetPostDefaults;

                        if (PeltelinSigns.CurAssembly.Panels.Count > 0)
                        {
                            var defaultOptions = lstPostDefaults.FirstOrDefault(x => x.state.ToLower().Contains(PeltelinSigns.CurAssembly.Panels[0].State.ToLower())).option;
                            if (!cbOption.Items.Contains(defaultOptions)) cbOption.Items.Add(defaultOptions);
                            cbOption.SelectedItem = defaultOptions;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - {nameof(cbSignType_SelectionChanged)}: {ex.Message}");
            }
        }

        /// <summary>
        /// Event wrapper. The parameterless overload is also called directly by buttonCopy_Click.
        /// </summary>
        private void cbOptions_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (!IsInitialized) return;
            cbOptions_SelectionChanged();
        }

        /// <summary>
        /// Resolves the single post definition that matches every selection exactly and fits the
        /// assembly area. Its block name and pay item go into the current post. Without a match it
        /// falls back to the first panel's state defaults. The cell name list is then rebuilt and
        /// the post preview refreshed.
        /// </summary>
        private void cbOptions_SelectionChanged() 
        {
            try
            {
                // A missing selection clears the post image and stops.
                if ((cbOption.SelectedItem == null) || (cbInstallation.SelectedItem == null) || (cbPostState.SelectedItem == null) || (cbSignType.SelectedItem == null)) { imgPost.Source = null; return; }

                PostDef post = null;

                // Match the value of the option exactly (i.e. 1M35 instead of 1)
                var inst = cbInstallation.SelectedItem.ToString();
                var mount = cbMounting.SelectedItem.ToString();
                var staate = cbPostState.SelectedItem.ToString();
                var signtype = cbSignType.SelectedItem.ToString();
                var opt = cbOption.SelectedItem.ToString();

                foreach (var thisPost in postDefFilter)
                {
                    var thismax = thisPost.AreaMax;
                    var thismin = thisPost.AreaMin;
                    var curArea = PeltelinSigns.CurAssembly.Area;

                    // Options must match exactly, ignoring case. A code such as 1M35 must not
                    // match a shorter option such as 1. The area window follows the definition's
                    // bound types, as in the filter.
                    if (thisPost.Installation.Equals(inst, StringComparison.InvariantCultureIgnoreCase)   &&
                        thisPost.Mounting.Equals(mount, StringComparison.InvariantCultureIgnoreCase)       &&
                        thisPost.State.Equals(staate, StringComparison.InvariantCultureIgnoreCase)         &&
                        thisPost.SignType.Equals(signtype, StringComparison.InvariantCultureIgnoreCase)    &&
                        thisPost.Option.Equals(opt, StringComparison.InvariantCultureIgnoreCase)           &&
                        InRange(PeltelinSigns.CurAssembly.Area, thisPost.AreaMin, thisPost.AreaMax, thisPost.AreaMinType, thisPost.AreaMaxType))
                    {
                        post = thisPost;
                        break;
                    }
                }
                
                // The list is cleared first, so the Add below returns index 0: a matched post's
                // block name is listed first.
                cbPostCellName.Items.Clear();
                var index = -1;
                if (post != null)
                {
                    // The block name is taken from the definition only when creating. In other
                    // modes the post keeps its own block name, and that name is the one listed.
                    if (PeltelinSigns.Mode == "Create") PeltelinSigns.CurAssembly.Post.BlockName = post.BlockName;
                    PeltelinSigns.CurAssembly.Post.PayName = post.PayName;
                    PeltelinSigns.CurAssembly.Post.PayItem = post.PayItem;
                    tbPayItemName.Text = post.PayName;
                    tbPayItem.Text = post.PayItem;
                    index = cbPostCellName.Items.Add(PeltelinSigns.CurAssembly.Post.BlockName);
                }
                else
                {
                    usingDefaultPostSettings = true;
                    var result = new PeltelinSignsXmlPosts();
                    var lstPostDefaults = result.GetPostDefaults;

                    if (PeltelinSigns.CurAssembly.Panels.Count > 0)
                    {
                        var signType = lstPostDefaults.FirstOrDefault(x => x.state.ToLower().Contains(PeltelinSigns.CurAssembly.Panels[0].State.ToLower())).signtype;
                        var postName = lstPostDefaults.FirstOrDefault(x => x.state.ToLower().Contains(PeltelinSigns.CurAssembly.Panels[0].State.ToLower())).payitemname;
                        var postValue = lstPostDefaults.FirstOrDefault(x => x.state.ToLower().Contains(PeltelinSigns.CurAssembly.Panels[0].State.ToLower())).payitemdesc;
                        PeltelinSigns.CurAssembly.Post.SignType = signType;
                        PeltelinSigns.CurAssembly.Post.PayName = postName;
                        PeltelinSigns.CurAssembly.Post.PayItem = postValue;
                    }
                }
                
                // Cell names read from the XML follow, skipping any already listed.
                foreach (var fileName in CheckCellFolderPaths.GetPostCellNamesFromXml())
                {
                    if (!cbPostCellName.Items.Contains(fileName))
                    {
                        cbPostCellName.Items.Add(fileName);
                    }
                }

                // Setting SelectedIndex raises cbPostCellName_SelectionChanged, which writes the
                // selected name into Post.BlockName. Without a matched post, that is the first XML
                // cell name.
                if (index == -1) index = 0;
                cbPostCellName.SelectedIndex = index;

                RefreshPreviewPost();
            }
            catch (Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - {nameof(cbOptions_SelectionChanged)}: {ex.Message}");
                LogUtility.LogEx(ex);
            }
        }

        private void miRemove_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // The menu item belongs to the location button's context menu, so its
                // PlacementTarget is the button the menu was opened on.
                var mi = (MenuItem)sender;
                var cm = (ContextMenu)mi.Parent;
                var btn = (Button)cm.PlacementTarget;
                btn.IsEnabled = true;
                btn.ClearValue(Control.BorderBrushProperty);
                // Read before the removal: when the location box shows the current panel's spot,
                // the current panel is replaced by the first remaining panel, or by a new one if
                // none remain.
                var currentPanel = tbLocation.Text == PeltelinSigns.CurPanel.Location;
                var location = btn.Content.ToString();
                if (PeltelinSigns.CurAssembly.Panels.Any(a => a.Location == location))
                    PeltelinSigns.CurAssembly.Panels.Remove(PeltelinSigns.CurAssembly.Panels.First(a => a.Location == location));
                if (currentPanel)
                {
                    if (PeltelinSigns.CurAssembly.Panels.Count != 0) PeltelinSigns.CurPanel = PeltelinSigns.CurAssembly.Panels[0];
                    else PeltelinSigns.CurPanel = new SignPanel();
                }

                RefreshPreviewAssembly();
            }
            catch (System.Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - {nameof(miRemove_Click)}: {ex.Message}");
            }
        }

        /// <summary>
        /// Returns the location key of the next button with neither a red nor a green border, or
        /// null when there is none. After F(0,0), the free buttons are sorted by their first letter
        /// in descending order, so 'F' comes before 'B'. The stable sort keeps list order within
        /// each letter, so the first free front spot wins, then the first free back spot.
        /// </summary>
        private string GetFreePosition(string curPanelLocation)
        {
            try
            {
                if (curPanelLocation == "F(0,0)")
                {
                    var freeBtns = btnLocations.Where(a => a.BorderBrush != Brushes.Red && a.BorderBrush != Brushes.Green).OrderByDescending(a => a.Content.ToString()[0]).ToList();
                    if (freeBtns.Count != 0) return freeBtns[0].Content.ToString();
                }
                else
                {
                    // For any other location, the scan starts at that button's own index, which
                    // the caller has just marked green, and moves forward through the list. Spots
                    // earlier in the list are not reconsidered.
                    int i = btnLocations.FindIndex(a => a.Content.ToString() == curPanelLocation);
                    
                    // First try to find the next open space after the location you just clicked
                    for (int j = i; j < btnLocations.Count; j++)
                    {
                        if (btnLocations[j].BorderBrush != Brushes.Red &&
                            btnLocations[j].BorderBrush != Brushes.Green)
                        {
                            return btnLocations[j].Content.ToString();
                        }
                    }
                }
            }
            catch (System.Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - GetFreeLocation: {ex.Message}");
            }
            return null;
        }

        private void cbPanelState_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            RefreshPreviewPanel();
        }
        #endregion User Events

        #region Local Methods

        /// <summary>
        /// Rebuilds the previews only when the width changes by 50 pixels or more. With imageWidth
        /// 290, a width of 320 is ignored because the difference is 30. A width of 360 sets
        /// imageWidth to 350 and redraws. Widths of 10 or less are ignored.
        /// </summary>
        private void spAll_SizeChanged(object sender, SizeChangedEventArgs e)
        {
            try
            {
                int i = (int)spAll.ActualWidth;
                if (i <= 10 || Math.Abs(imageWidth - i) < 50) return;
                imageWidth = i - 10;
                RefreshPreviews();
            }
            catch (System.Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - StackPanel_SizeChanged: {ex.Message}");
            }
        }
        #endregion Local Methods

        /// <summary>
        /// Rotates a panel image by its exact PanelRotation of 90, 180 or 270 degrees. The
        /// RotateTransform has no centre, so it turns about the image's top-left corner. Any other
        /// value, including 0, leaves the image's current RenderTransform in place.
        /// </summary>
        public static void SignRotation( ref System.Windows.Controls.Image imgPanel, ref SignPanel panel) {
                RotateTransform rotateTransform5 = new RotateTransform(270);
                RotateTransform rotateTransform6 = new RotateTransform(180);
                RotateTransform rotateTransform7 = new RotateTransform(90);

                if ( panel.PanelRotation.Equals( 270.0)) {
                    imgPanel.RenderTransform = rotateTransform5;
                }
                if ( panel.PanelRotation.Equals( 180.0)) {
                    imgPanel.RenderTransform = rotateTransform6;
                }
                if ( panel.PanelRotation.Equals( 90.0)) {
                    imgPanel.RenderTransform = rotateTransform7;
                  }

        }

        #region Button Events

        /// <summary>
        /// The panel, assembly and post previews are rebuilt in turn, all at the current
        /// imageWidth.
        /// </summary>
        private void RefreshPreviews()
        {
            try
            {
                RefreshPreviewPanel();
                RefreshPreviewAssembly();
                RefreshPreviewPost();
            }
            catch (System.Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - {nameof(RefreshPreviews)}: {ex.Message}");
            }
        }

        private void RefreshPreviewPanel()
        {
            try
            {
                if (imgPanel == null) return;

                // The preview is square, imageWidth on each side. When no image is produced, the
                // group box is hidden rather than left empty.
                imgPanel.Source = PeltelinSigns.BuildPreview(PeltelinSigns.CurPanel, imageWidth, imageWidth);

                if (imgPanel.Source != null) gbPanel.Visibility = Visibility.Visible;
                else gbPanel.Visibility = Visibility.Collapsed;
            }
            catch (System.Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - {nameof(RefreshPreviewPanel)}: {ex.Message}");
            }
        }

        private void RefreshPreviewAssembly()
        {
            try
            {
                 
                if (imgAssembly == null) return;

                imgAssembly.Source = PeltelinSigns.BuildPreview(PeltelinSigns.CurAssembly, imageWidth, imageWidth);

                if (imgAssembly.Source != null) gbAssembly.Visibility = Visibility.Visible;
                else gbAssembly.Visibility = Visibility.Collapsed;
            }
            catch (System.Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - {nameof(RefreshPreviewAssembly)}: {ex.Message}");
            }
        }

        /// <summary>
        /// In View mode a block name stored in the drawing for this assembly overrides the one held
        /// in memory.
        /// </summary>
        private void RefreshPreviewPost()
        {
            try
            {
                if (imgPost == null) return;
                if (PeltelinSigns.CurAssembly == null) return;
                // An assembly with no name leaves the post image as it was.
                if (string.IsNullOrEmpty(PeltelinSigns.CurAssembly.Name)) return;
                var blockName = PeltelinSigns.GetPostBlockNameFromAssembly(PeltelinSigns.CurAssembly.Name);
                if (PeltelinSigns.Mode == "View" && blockName.Trim() != string.Empty)
                    PeltelinSigns.CurAssembly.Post.BlockName = blockName;
                imgPost.Source = PeltelinSigns.BuildPreview(PeltelinSigns.CurAssembly.Post, imageWidth, imageWidth);
            }
            catch (System.Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - {nameof(RefreshPreviewPost)}: {ex.Message}");
            }
        }

        /// <summary>
        /// Adds a back panel for each front panel that has no back panel at the same row and
        /// column. Each new back panel's button is marked green.
        /// </summary>
        private void btnMirror_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Mirror in reverse (fromRight->toLeft).
                var panels = new List<SignPanel>();
                foreach (var fsp in PeltelinSigns.CurAssembly.Panels) panels.Add(fsp);
                foreach (var panel in panels)
                {
                    if (!panel.Front) continue; // Only mirror front, back will follow.
                    if (PeltelinSigns.CurAssembly.Panels.Any(a => !a.Front && a.Column == panel.Column && a.Row == panel.Row)) continue; // Panel already exists.
                    var mirror = panel.Copy();
                    // The mirror keeps everything after the first letter, so "F(0,0)" becomes
                    // "B(0,0)".
                    mirror.Location = "B" + panel.Location.Substring(1);
                    PeltelinSigns.CurAssembly.Panels.Add(mirror);
                    var btn = btnLocations.Find(a => a.Content.ToString() == mirror.Location);
                    btn.BorderBrush = Brushes.Green;
                }
                RefreshPreviewAssembly();
            }
            catch (System.Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - {nameof(btnMirror_Click)}: {ex.Message}");
            }
        }

        private void tbField_LostFocus(object sender, RoutedEventArgs e)
        {
        }

        /// <summary>
        /// Any edit to a panel text field redraws the panel preview.
        /// </summary>
        private void tbField_TextChanged(object sender, TextChangedEventArgs e)
        {
            RefreshPreviewPanel();
        }

        #endregion Button Events

        #region UI Interface Methods

        private void SetAssemblyModeView()
        {
            try
            {
                expAssembly.IsEnabled = true;
                expAssembly.IsExpanded = true;
                expAssembly.Visibility = Visibility.Visible;

                this.tbAssemblyName.IsEnabled = false;
                // A row height of 0 hides the second row of the assembly grid, and a star height
                // shows it again.
                this.gridAssembly.RowDefinitions[1].Height = new GridLength(0);
                this.cbStructure.IsEnabled = false;
                this.buttonAssembly.Visibility = Visibility.Collapsed;
            }
            catch (System.Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - {nameof(SetAssemblyModeEdit)}: {ex.Message}");
            }
        }

        private void SetAssemblyModeEdit()
        {
            try
            {
                expAssembly.IsEnabled = true;
                expAssembly.IsExpanded = true;
                expAssembly.Visibility = Visibility.Visible;

                this.tbAssemblyName.IsEnabled = true;
                this.gridAssembly.RowDefinitions[1].Height = new GridLength(0);
                this.cbStructure.IsEnabled = true;
                this.buttonAssembly.Visibility = Visibility.Visible;
            }
            catch (System.Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - {nameof(SetAssemblyModeEdit)}: {ex.Message}");
            }
        }

        /// <summary>
        /// Shows the panel section read-only: inputs disabled, and the add, confirm and mirror
        /// controls hidden. expanded only decides whether the expander is open.
        /// </summary>
        private void SetPanelModeView(bool expanded)
        {
            try
            {
                expPanel.IsEnabled = true;
                expPanel.IsExpanded = expanded;
                expPanel.Visibility = Visibility.Visible;
                btnMirror.Visibility = Visibility.Collapsed;
                this.gridPanel.RowDefinitions[1].Height = new GridLength(0);
                this.cbApp.IsEnabled = false;
                this.cbClass.IsEnabled = false;
                this.cbName.IsEnabled = false;
                this.cbSize.IsEnabled = false;
                this.cbPanelState.IsEnabled = false;
                this.btnStateAll.Visibility = Visibility.Collapsed;
                this.tbField1.IsEnabled = false;
                this.tbField2.IsEnabled = false;
                this.tbField3.IsEnabled = false;
                this.tbField4.IsEnabled = false;
                this.tbField5.IsEnabled = false;
                this.tbField6.IsEnabled = false;
                this.buttonAddPanel.Visibility = Visibility.Collapsed;
                this.buttonPanel.Visibility = Visibility.Collapsed;
                this.buttonLocation.IsEnabled = false;
            }
            catch (System.Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - {nameof(SetPanelModeView)}: {ex.Message}");
            }
        }

        /// <summary>
        /// Reverses SetPanelModeView: inputs enabled, controls shown, and the second grid row given
        /// star height.
        /// </summary>
        private void SetPanelModeEdit(bool expanded)
        {
            try
            {
                expPanel.IsEnabled = true;
                expPanel.IsExpanded = expanded;
                expPanel.Visibility = Visibility.Visible;
                btnMirror.Visibility = Visibility.Visible;
                this.gridPanel.RowDefinitions[1].Height = new GridLength(1, GridUnitType.Star);
                this.cbApp.IsEnabled = true;
                this.cbClass.IsEnabled = true;
                this.cbName.IsEnabled = true;
                this.cbSize.IsEnabled = true;
                this.cbPanelState.IsEnabled = true;
                this.btnStateAll.Visibility = Visibility.Visible;
                this.tbField1.IsEnabled = true;
                this.tbField2.IsEnabled = true;
                this.tbField3.IsEnabled = true;
                this.tbField4.IsEnabled = true;
                this.tbField5.IsEnabled = true;
                this.tbField6.IsEnabled = true;
                this.buttonAddPanel.Visibility = Visibility.Visible;
                this.buttonPanel.Visibility = Visibility.Visible;
                this.buttonLocation.IsEnabled = true;
            }
            catch (System.Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - {nameof(SetPanelModeEdit)}: {ex.Message}");
            }
        }

        /// <summary>
        /// Read-only post layout. The first post grid row is hidden, and both the post and pay item
        /// expanders open or close according to expanded.
        /// </summary>
        private void SetPostModeView(bool expanded)
        {
            try
            {
                expPost.IsEnabled = true;
                expPost.IsExpanded = expanded;
                expPost.Visibility = Visibility.Visible;
                expPostPayItems.IsEnabled = true;
                expPostPayItems.IsExpanded = expanded;
                expPostPayItems.Visibility = Visibility.Visible;
                this.gridPost.RowDefinitions[0].Height = new GridLength(0);
                this.cbInstallation.IsEnabled = false;
                this.cbMounting.IsEnabled = false;
                this.cbPostState.IsEnabled = false;
                this.cbSignType.IsEnabled = false;
                this.cbOption.IsEnabled = false;
                this.cbPostCellName.IsEnabled = false;
                this.buttonPost.Visibility = Visibility.Collapsed;
            }
            catch (System.Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - {nameof(SetPostModeView)}: {ex.Message}");
            }
        }

        private void SetPostModeEdit(bool expanded)
        {
            try
            {
                expPost.IsEnabled = true;
                expPost.IsExpanded = expanded;
                expPost.Visibility = Visibility.Visible;
                expPostPayItems.IsEnabled = true;
                expPostPayItems.IsExpanded = expanded;
                expPostPayItems.Visibility = Visibility.Visible;
                this.gridPost.RowDefinitions[0].Height = new GridLength(1, GridUnitType.Star);
                this.cbInstallation.IsEnabled = true;
                this.cbMounting.IsEnabled = true;
                this.cbPostState.IsEnabled = true;
                this.cbSignType.IsEnabled = true;
                this.cbOption.IsEnabled = true;
                this.cbPostCellName.IsEnabled = true;
                this.buttonPost.Visibility = Visibility.Visible;
            }
            catch (System.Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - {nameof(SetPostModeEdit)}: {ex.Message}");
            }
        }

        /// <summary>
        /// Sets the View layout. Without a current assembly name, only the picker and the New and
        /// Open buttons are shown. With one, every section is shown read-only. The pay item
        /// expander is disabled in both cases.
        /// </summary>
        private void SetModeView()
        {
            try
            {
                if (string.IsNullOrWhiteSpace(PeltelinSigns.CurAssembly.Name))
                {
                    tbAssemblies.Visibility = Visibility.Visible;
                    cbAssemblies.Visibility = Visibility.Visible;
                    buttonNew.Visibility = Visibility.Visible;
                    buttonOpen.Visibility = Visibility.Visible;
                    buttonSave.Visibility = Visibility.Collapsed;
                    buttonCopy.Visibility = Visibility.Collapsed;
                    buttonEdit.Visibility = Visibility.Collapsed;
                    buttonCancel.Visibility = Visibility.Collapsed;
                    expAssembly.Visibility = Visibility.Collapsed;
                    expPanel.Visibility = Visibility.Collapsed;
                    expPost.Visibility = Visibility.Collapsed;
                    expPostPayItems.Visibility = Visibility.Collapsed;
                    expPlacement.Visibility = Visibility.Collapsed;
                }
                else
                {
                    tbAssemblies.Visibility = Visibility.Visible;
                    cbAssemblies.Visibility = Visibility.Visible;
                    buttonNew.Visibility = Visibility.Visible;
                    buttonOpen.Visibility = Visibility.Visible;
                    buttonSave.Visibility = Visibility.Visible;
                    buttonCopy.Visibility = Visibility.Visible;
                    buttonEdit.Visibility = Visibility.Visible;
                    buttonCancel.Visibility = Visibility.Collapsed;

                    SetAssemblyModeView();
                    SetPanelModeView(expanded: true);
                    SetPostModeView(expanded: true);
                    expPlacement.Visibility = Visibility.Collapsed;
                }
                expPostPayItems.IsEnabled = false;

            }
            catch (System.Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - {nameof(SetModeView)}: {ex.Message}");
            }
        }

        /// <summary>
        /// Sets the Create layout: only the assembly section is open and editable, and Cancel
        /// replaces the picker buttons.
        /// </summary>
        private void SetModeCreate()
        {
            try
            {
                tbAssemblies.Visibility = Visibility.Collapsed;
                cbAssemblies.Visibility = Visibility.Collapsed;
                buttonNew.Visibility = Visibility.Collapsed;
                buttonOpen.Visibility = Visibility.Collapsed;
                buttonSave.Visibility = Visibility.Collapsed;
                buttonCopy.Visibility = Visibility.Collapsed;
                buttonEdit.Visibility = Visibility.Collapsed;
                buttonCancel.Visibility = Visibility.Visible;

                expAssembly.IsEnabled = true;
                expAssembly.IsExpanded = true;
                expAssembly.Visibility = Visibility.Visible;

                tbAssemblyName.IsEnabled = true;
                cbJustification.IsEnabled = true;
                gridAssembly.RowDefinitions[1].Height = new GridLength(1, GridUnitType.Star);
                cbStructure.IsEnabled = true;
                buttonAssembly.Visibility = Visibility.Visible;

                expPanel.Visibility = Visibility.Collapsed;
                expPost.Visibility = Visibility.Collapsed;

                expPlacement.Visibility = Visibility.Collapsed;

                expPostPayItems.IsEnabled = true;
                expPostPayItems.IsExpanded = true;
                expPostPayItems.Visibility = Visibility.Collapsed;

                // This is reached after Mode has become "Create", so cbAssemblies_SelectionChanged
                // sees a mode other than View and returns without loading anything.
                cbAssemblies.SelectedItem = null;
                RefreshPreviews();
            }
            catch (System.Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - {nameof(SetModeCreate)}: {ex.Message}");
            }
        }

        /// <summary>
        /// Sets the Edit layout: every section is editable, placement is open, the pay item
        /// expander is hidden and Finish is shown.
        /// </summary>
        private void SetModeEdit()
        {
            try
            {
                tbAssemblies.Visibility = Visibility.Collapsed;
                cbAssemblies.Visibility = Visibility.Collapsed;
                buttonNew.Visibility = Visibility.Collapsed;
                buttonOpen.Visibility = Visibility.Collapsed;
                buttonSave.Visibility = Visibility.Collapsed;
                buttonCopy.Visibility = Visibility.Collapsed;
                buttonEdit.Visibility = Visibility.Collapsed;
                buttonAssembly.Visibility = Visibility.Collapsed;
                buttonCancel.Visibility = Visibility.Visible;

                expAssembly.IsEnabled = true;
                expAssembly.IsExpanded = true;
                expAssembly.Visibility = Visibility.Visible;
                this.tbAssemblyName.IsEnabled = true;
                this.gridAssembly.RowDefinitions[1].Height = new GridLength(1, GridUnitType.Star);
                this.cbStructure.IsEnabled = true;
                buttonAssembly.Visibility = Visibility.Visible;

                SetPanelModeEdit(true);
                SetPostModeEdit(true);

                expPlacement.IsEnabled = true;
                expPlacement.IsExpanded = true;
                expPlacement.Visibility = Visibility.Visible;
                expPostPayItems.IsEnabled = false;
                expPostPayItems.IsExpanded = false;
                expPostPayItems.Visibility = Visibility.Collapsed;
                buttonSignPlacement.Visibility = Visibility.Visible;

                if (PeltelinSigns.CurAssembly.IsPanelAndPost)
                    buttonPostPlacement.Visibility = Visibility.Visible;
                else
                    buttonPostPlacement.Visibility = Visibility.Collapsed;

                btnFinish.Visibility = Visibility.Visible;
            }
            catch (System.Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - {nameof(SetModeEdit)}: {ex.Message}");
            }
        }

        /// <summary>
        /// Loads the chosen assembly into the shared state and fills the post boxes from its stored
        /// post. It does nothing outside View mode.
        /// </summary>
        private void cbAssemblies_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            try
            {
                using (var transaction = Active.Database.TransactionManager.StartTransaction())
                {
                    if (PeltelinSigns.Mode != "View")
                    {
                        transaction.Commit();
                        return;
                    }

                    // The filter is reset to the full definition list, so the match test below
                    // ignores area and width. It is narrowed again near the end.
                    postDefFilter.Clear();
                    postDefFilter = fsp.GetPostDefs();

                    if (cbAssemblies.SelectedItem == null)
                    {
                        PeltelinSigns.CurAssembly = new SignAssembly();
                        PeltelinSigns.CurPanel = new SignPanel();
                    }
                    else
                    {
                        PeltelinSigns.CurAssembly = (SignAssembly)cbAssemblies.SelectedItem;
                        if (PeltelinSigns.CurAssembly.Panels.Count != 0)
                        {
                            PeltelinSigns.CurPanel = PeltelinSigns.CurAssembly.Panels[0];
                        }
                        else PeltelinSigns.CurPanel = new SignPanel();
                        // Only a real selection zooms to the assembly. A null selection resets to
                        // an empty assembly and panel.
                        ZoomAndHighlight.ZoomAndHighlightAssembly(PeltelinSigns.CurAssembly.Name);
                    }

                    string postInstallation = PeltelinSigns.CurAssembly.Post.Installation;
                    string postMounting = PeltelinSigns.CurAssembly.Post.Mounting;
                    string postState = PeltelinSigns.CurAssembly.Post.State;
                    string postSignType = PeltelinSigns.CurAssembly.Post.SignType;
                    string postOption = PeltelinSigns.CurAssembly.Post.Option;
                    string postCellName = PeltelinSigns.CurAssembly.Post.BlockName;
                    var postPayItemName = PeltelinSigns.CurAssembly.Post.PayName;
                    var postPayItemValue = PeltelinSigns.CurAssembly.Post.PayItem;

                    // The flag is set when the loaded post matches no definition. When it is set,
                    // the post fields come from the defaults for the first panel's state.
                    usingDefaultPostSettings = PeltelinSigns.CurAssembly.Panels.Count > 0 && !postDefFilter.Any(a => string.Equals(a.Installation, postInstallation, StringComparison.OrdinalIgnoreCase) && string.Equals(a.Mounting, postMounting, StringComparison.OrdinalIgnoreCase) && string.Equals(a.SignType, postSignType, StringComparison.OrdinalIgnoreCase) && string.Equals(a.Option, postOption, StringComparison.OrdinalIgnoreCase));
                    if (usingDefaultPostSettings) // Use current panel state only if post settings were not found.
                    {
                        var result = new PeltelinSignsXmlPosts();
                        var lstPostDefaults = result.GetPostDefaults;
                        // The defaults require at least one panel, which the flag ensures.
                        postMounting = lstPostDefaults.FirstOrDefault(x => x.state.ToLower().Contains(PeltelinSigns.CurAssembly.Panels[0].State.ToLower())).mounting;
                        postState = lstPostDefaults.FirstOrDefault(x => x.state.ToLower().Contains(PeltelinSigns.CurAssembly.Panels[0].State.ToLower())).state;
                        postSignType = lstPostDefaults.FirstOrDefault(x => x.state.ToLower().Contains(PeltelinSigns.CurAssembly.Panels[0].State.ToLower())).signtype; 
                        postOption = lstPostDefaults.FirstOrDefault(x => x.state.ToLower().Contains(PeltelinSigns.CurAssembly.Panels[0].State.ToLower())).option;
                        postCellName = PeltelinSigns.CurAssembly.Post.BlockName;
                        postPayItemName = lstPostDefaults.FirstOrDefault(x => x.state.ToLower().Contains(PeltelinSigns.CurAssembly.Panels[0].State.ToLower())).payitemname;
                        postPayItemValue = lstPostDefaults.FirstOrDefault(x => x.state.ToLower().Contains(PeltelinSigns.CurAssembly.Panels[0].State.ToLower())).payitemdesc;


                        // The loaded values are added to the boxes if missing, so they can be
                        // shown even when no definition offers them. The state is tested in both
                        // lower and upper case.
                        if (!cbInstallation.Items.Contains(postInstallation)) cbInstallation.Items.Add(postInstallation);
                        if (!cbMounting.Items.Contains(postMounting)) cbMounting.Items.Add(postMounting);
                        if (!cbPostState.Items.Contains(postState.ToLower()) && !cbPostState.Items.Contains(postState.ToUpper())) cbPostState.Items.Add(postState);
                        if (!cbSignType.Items.Contains(postSignType)) cbSignType.Items.Add(postSignType);
                        if (!cbOption.Items.Contains(postOption)) cbOption.Items.Add(postOption);
                        if (!cbPostCellName.Items.Contains(postCellName)) cbPostCellName.Items.Add(postCellName);

                        PeltelinSigns.CurAssembly.Post.SignType = postSignType;
                        PeltelinSigns.CurAssembly.Post.PayName = postPayItemName;
                        PeltelinSigns.CurAssembly.Post.PayItem = postPayItemValue;

                    }
                    else
                    {
                        cbInstallation.Items.Clear();
                        foreach (var installation in postDefFilter.Select(a => a.Installation).Distinct().ToList())
                            cbInstallation.Items.Add(installation);
                    }

                    // Each box shows the first item that contains the stored value, by way of
                    // SetComboBoxText.
                    cbInstallation.Text = SetComboBoxText(cbInstallation, postInstallation);
                    cbMounting.Text = SetComboBoxText(cbMounting, postMounting);
                    cbPostState.Text = SetComboBoxText(cbPostState, postState);
                    cbSignType.Text = SetComboBoxText(cbSignType, postSignType);
                    cbOption.Text = SetComboBoxText(cbOption, postOption);
                    cbPostCellName.Text = SetComboBoxText(cbPostCellName, postCellName);
                    
                    postDefFilter = xmlPostDefs.Where(a => InRange(PeltelinSigns.CurAssembly.Area, a.AreaMin, a.AreaMax, a.AreaMinType, a.AreaMaxType)
                                                           && InRange(PeltelinSigns.CurAssembly.Width, a.WidthMin, a.WidthMax, a.WidthMinType, a.WidthMaxType)
                    ).ToList();

                    // The mode is already View at this point, so SetMode applies SetModeView
                    // directly.
                    SetMode("View");
                    RefreshPreviews();
                    clearHighlight = false;
                    tbStep.Text = string.Empty;

                    transaction.Commit();
                }
            }
            catch (System.Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - {nameof(cbAssemblies_SelectionChanged)}: {ex.Message}");
            }
        }

        /// <summary>
        /// Returns the first item whose text contains currentValue, ignoring case, or "" when none
        /// does. With items "AB" and "A", the value "a" returns "AB". An empty value matches the
        /// first item.
        /// </summary>
        private string SetComboBoxText(ComboBox cb, string currentValue)
        {
            foreach (var item in cb.Items)
            {
                if (item.ToString().ToLower().Contains(currentValue.ToLower()))
                {
                    return item.ToString();
                }
            }
            return "";
        }
        
        /// <summary>
        /// Selects an assembly by exact name, or clears the selection. The change is made with
        /// ZoomAndHighlight.Enabled turned off, and it is turned back on afterwards.
        /// </summary>
        public void SelectAssembly(string assemblyName)
        {
            try
            {
                ZoomAndHighlight.Enabled = false;
                if (PeltelinSigns.Assemblies.Any(a => a.Name == assemblyName)) cbAssemblies.SelectedItem = PeltelinSigns.Assemblies.First(a => a.Name == assemblyName);
                else cbAssemblies.SelectedItem = null;
                ZoomAndHighlight.Enabled = true;
            }
            catch (System.Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - {nameof(SelectAssembly)}: {ex.Message}");
            }
        }

        private void btnFinish_Click(object sender, RoutedEventArgs e)
        {
            ConfirmAssembly();
            ClearAllPositions();
        }

        /// <summary>
        /// Reloads the current assembly from the drawing under its name and selects it again in
        /// view mode. Setting Mode to "View" with an empty assembly first gives the bare layout.
        /// Reselecting then loads the full view.
        /// </summary>
        private void ConfirmAssembly()
        {
            try
            {
                using (var transaction = Active.Database.TransactionManager.StartTransaction())
                {
                    tbStep.Text = string.Empty;

                    string assemblyName = PeltelinSigns.CurAssembly.Name;

                    PeltelinSigns.CurAssembly = new SignAssembly();
                    PeltelinSigns.CurPanel = new SignPanel();
                    PeltelinSigns.Mode = "View";
                    PeltelinSigns.ImportAssembly(assemblyName);

                    PeltelinSigns.SortAssemblies();

                    ZoomAndHighlight.Enabled = false;

                    PeltelinSigns.ImportFromDrawing();
                    Active.InfoMessage("After importing from drawing : " + PeltelinSigns.CurAssembly.Post.BlockName);

                    // The selection is cleared first, so that setting it afterwards always raises
                    // cbAssemblies_SelectionChanged, even for the same assembly.
                    cbAssemblies.SelectedItem = null;

                    if (PeltelinSigns.Assemblies.Any(a => a.Name == assemblyName))
                    {
                        SignAssembly asm = PeltelinSigns.Assemblies.First(a => a.Name == assemblyName);
                        cbAssemblies.SelectedItem = asm;
                    }

                    Active.InfoMessage("Automatically selected assembly we just added: " + PeltelinSigns.CurAssembly.Post.BlockName);
                    ZoomAndHighlight.Enabled = true;

                    RefreshPreviews();

                    SignsApp.peltelinSigns.SetTabView(true);

                    SetPanelModeView(expanded: true);
                    SetPostModeView(expanded: true);
                    expAssembly.IsEnabled = true;
                    expAssembly.IsExpanded = true;
                    expAssembly.Visibility = Visibility.Visible;
                    expPanel.IsEnabled = true;
                    expPanel.IsExpanded = true;
                    expPanel.Visibility = Visibility.Visible;
                    expPost.IsEnabled = true;
                    expPost.IsExpanded = true;
                    expPost.Visibility = Visibility.Visible;
                    expPostPayItems.IsEnabled = true;
                    expPostPayItems.IsExpanded = true;
                    expPostPayItems.Visibility = Visibility.Collapsed;

                    transaction.Commit();
                }
            }
            catch (System.Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - {nameof(SelectAssembly)}: {ex.Message}");
            }
        }

        /// <summary>
        /// Loads an assembly from an XML file as a new copy. The name gets a "-" appended and is
        /// then passed to GetNextAssemblyName, the time is reset, and the control enters Create
        /// mode with every section editable.
        /// </summary>
        private void buttonOpen_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                tbStep.Text = string.Empty;

                string filePath = string.Empty;
                bool isExportable = false;
                PeltelinSigns.ShowOpenAssembly(ref filePath, ref isExportable);
                if (string.IsNullOrWhiteSpace(filePath)) return;

                var result = SignAssembly.XMLOpen(filePath, isExportable);
                if (result == null) return;

                result.Name += "-";
                result.Name = PeltelinSigns.GetNextAssemblyName(result.Name);
                result.CreatedTime = DateTime.Now;

                PeltelinSigns.SetCurAssembly(result);

                if (PeltelinSigns.CurAssembly.Panels.Count != 0) PeltelinSigns.CurPanel = PeltelinSigns.CurAssembly.Panels[0];
                else PeltelinSigns.CurPanel = new SignPanel();

                postDefFilter = xmlPostDefs.Where(a => InRange(PeltelinSigns.CurAssembly.Area, a.AreaMin, a.AreaMax, a.AreaMinType, a.AreaMaxType)
                                               && InRange(PeltelinSigns.CurAssembly.Width, a.WidthMin, a.WidthMax, a.WidthMinType, a.WidthMaxType)
                ).ToList();

                // The stored post values are read into locals, then put into the boxes with
                // AddAndSetToComboBox, which adds any value missing from the list.
                using (Dispatcher.DisableProcessing())
                {
                    string curAssemblyName = PeltelinSigns.CurAssembly.Name;
                    string curStructure = PeltelinSigns.CurAssembly.Structure;
                    string postInstallation = PeltelinSigns.CurAssembly.Post.Installation;
                    string postMounting = PeltelinSigns.CurAssembly.Post.Mounting;
                    string postState = PeltelinSigns.CurAssembly.Post.State;
                    string postSignType = PeltelinSigns.CurAssembly.Post.SignType;
                    string postOption = PeltelinSigns.CurAssembly.Post.Option;
                    string postCellName = PeltelinSigns.CurAssembly.Post.BlockName;

                    cbInstallation.Items.Clear();
                    foreach (var installation in postDefFilter.Select(a => a.Installation).Distinct().ToList())
                        cbInstallation.Items.Add(installation);

                    AddAndSetToComboBox(postInstallation, cbInstallation);
                    AddAndSetToComboBox(postMounting, cbMounting);
                    AddAndSetToComboBox(postSignType, cbSignType);
                    AddAndSetToComboBox(postOption, cbOption);
                    AddAndSetToComboBox(postCellName, cbPostCellName);

                    // The structure is restored only if a ComboBoxItem has exactly that content.
                    if (cbStructure.Items.Cast<ComboBoxItem>().Any(cbi => cbi.Content.Equals(curStructure)))
                        cbStructure.Text = curStructure;

                    tbAssemblyName.Text = curAssemblyName;
                }

                // Setting Mode calls SetModeCreate through the binding, and that collapses the
                // panel and post sections. The lines below must come after it, because they show
                // those sections again.
                PeltelinSigns.Mode = "Create";

                SetPanelModeEdit(true);
                SetPostModeEdit(true);
                expAssembly.IsEnabled = true;
                expAssembly.IsExpanded = true;
                expAssembly.Visibility = Visibility.Visible;
                expPanel.IsEnabled = true;
                expPanel.IsExpanded = true;
                expPanel.Visibility = Visibility.Visible;
                expPost.IsEnabled = true;
                expPost.IsExpanded = true;
                expPost.Visibility = Visibility.Visible;
                expPostPayItems.IsEnabled = true;
                expPostPayItems.IsExpanded = true;
                expPostPayItems.Visibility = Visibility.Collapsed;
                expPlacement.IsEnabled = true;
                expPlacement.IsExpanded = true;
                expPlacement.Visibility = Visibility.Visible;
                buttonSignPlacement.Visibility = Visibility.Visible;

                if (PeltelinSigns.CurAssembly.IsPanelAndPost)
                    buttonPostPlacement.Visibility = Visibility.Visible;
                else
                    buttonPostPlacement.Visibility = Visibility.Collapsed;
            }
            catch (System.Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - {nameof(buttonOpen_Click)}: {ex.Message}");
            }
        }

        private void buttonSave_Click(object sender, RoutedEventArgs e)
        {
            SignAssembly.XMLSave(PeltelinSigns.CurAssembly);
        }

        /// <summary>
        /// Copies the current assembly under the next free name and switches to Create mode.
        /// cbOptions_SelectionChanged then re-resolves the post definition and pay item for the
        /// copy.
        /// </summary>
        private void buttonCopy_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                var copyAssembly = PeltelinSigns.CurAssembly.Copy();
                copyAssembly.Name = PeltelinSigns.GetNextAssemblyName(copyAssembly.Name);
                copyAssembly.DisplayName = copyAssembly.Name;
                PeltelinSigns.CurAssembly = copyAssembly;
                if (PeltelinSigns.CurAssembly.Panels.Count != 0) PeltelinSigns.CurPanel = PeltelinSigns.CurAssembly.Panels[0];
                else PeltelinSigns.CurPanel = new SignPanel();

                PeltelinSigns.Mode = "Create";
                SetAssemblyModeEdit();
                SetPanelModeEdit(true);
                SetPostModeEdit(true);
                expPlacement.IsEnabled = true;
                expPlacement.IsExpanded = true;
                expPlacement.Visibility = Visibility.Visible;
                buttonSignPlacement.Visibility = Visibility.Visible;

                if (PeltelinSigns.CurAssembly.IsPanelAndPost)
                    buttonPostPlacement.Visibility = Visibility.Visible;
                else
                    buttonPostPlacement.Visibility = Visibility.Collapsed;
                cbOptions_SelectionChanged();
            }
            catch (System.Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - {nameof(buttonCopy_Click)}: {ex.Message}");
            }
        }

        /// <summary>
        /// After a Yes in the dialog, every panel in the assembly gets the state shown in the panel
        /// state box.
        /// </summary>
        private void btnStateAll_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                if (string.IsNullOrWhiteSpace(cbPanelState.Text)) return;
                var dr = System.Windows.MessageBox.Show("Set all states to \"" + cbPanelState.Text + "\" ?", "Set States", MessageBoxButton.YesNo);
                if (dr != MessageBoxResult.Yes) return;
                foreach (var panel in PeltelinSigns.CurAssembly.Panels) panel.State = cbPanelState.Text;
            }
            catch (System.Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - {nameof(btnStateAll_Click)}: {ex.Message}");
            }
        }

        /// <summary>
        /// The change to "Edit" reaches SetModeEdit through the tbMode binding.
        /// </summary>
        private void buttonEdit_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                PeltelinSigns.Mode = "Edit";
            }
            catch (System.Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - {nameof(buttonEdit_Click)}: {ex.Message}");
            }
        }

        private void popupPanelSearch_Opened(object sender, EventArgs e)
        {
            try
            {
                FocusManager.SetFocusedElement(this, tbPanelFilter);
                Keyboard.Focus(tbPanelFilter);
            }
            catch (System.Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - {nameof(popupPanelSearch_Opened)}: {ex.Message}");
            }
        }

        private void popupPostSearch_Opened(object sender, EventArgs e)
        {
            try
            {
                FocusManager.SetFocusedElement(this, tbPostFilter);
                Keyboard.Focus(tbPostFilter);
            }
            catch (System.Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - {nameof(popupPostSearch_Opened)}: {ex.Message}");
            }
        }

        /// <summary>
        /// Colours and enables the location buttons for the current mode. Yellow marks the current
        /// or moving panel, green marks occupied spots, and cleared borders mark free ones. In View
        /// mode free spots are disabled. During a relocate the source is disabled, so it cannot be
        /// its own target.
        /// </summary>
        private void SetLocationButtons()
        {
            try
            {
                using (Dispatcher.DisableProcessing())
                {
                    // Place yellow border on current panel position.
                    if (panelMode == "Relocate")
                    {
                        foreach (var btn in btnLocations)
                        {
                            if (relocateLocation == btn.Content.ToString())
                            {
                                btn.IsEnabled = false;
                                btn.BorderBrush = Brushes.Yellow;
                                continue;
                            }
                            if (PeltelinSigns.CurAssembly.Panels.Any(a => a.Location == btn.Content.ToString()))
                            {
                                btn.IsEnabled = true;
                                btn.BorderBrush = Brushes.Green;
                                continue;
                            }
                            btn.IsEnabled = true;
                            btn.ClearValue(Control.BorderBrushProperty);
                        }
                    }
                    else if (PeltelinSigns.Mode == "View")
                    {
                        foreach (var btn in btnLocations)
                        {
                            if (PeltelinSigns.CurPanel.Location == btn.Content.ToString())
                            {
                                btn.IsEnabled = true;
                                btn.BorderBrush = Brushes.Yellow;
                                continue;
                            }
                            if (PeltelinSigns.CurAssembly.Panels.Any(a => a.Location == btn.Content.ToString()))
                            {
                                btn.IsEnabled = true;
                                btn.BorderBrush = Brushes.Green;
                                continue;
                            }
                            btn.IsEnabled = false;
                            btn.ClearValue(Control.BorderBrushProperty);
                        }
                    }
                    else if (PeltelinSigns.Mode == "Create" || PeltelinSigns.Mode == "Edit")
                    {
                        foreach (var btn in btnLocations)
                        {
                            if (PeltelinSigns.CurPanel.Location == btn.Content.ToString()) btn.BorderBrush = Brushes.Yellow;
                            else if (PeltelinSigns.CurAssembly.Panels.Any(a => a.Location == btn.Content.ToString())) btn.BorderBrush = Brushes.Green;
                            else btn.ClearValue(Control.BorderBrushProperty);
                            btn.IsEnabled = true;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - {nameof(SetLocationButtons)}: {ex.Message}");
            }
        }

        /// <summary>
        /// Cancel goes back through ConfirmAssembly, which reloads the assembly from the drawing
        /// under its current name. Then the button borders and the drawing highlights are cleared.
        /// </summary>
        private void buttonCancel_Click(object sender, RoutedEventArgs e)
        {
            ConfirmAssembly();
            ClearAllPositions();
            ZoomAndHighlight.ClearHighlights();
        }

        /// <summary>
        /// Clears every location button's border and enables it, which also wipes the red and green
        /// marks GetFreePosition relies on.
        /// </summary>
        private void ClearAllPositions()
        {
            foreach (var btn in btnLocations)
            {
                btn.ClearValue(Control.BorderBrushProperty);
                btn.IsEnabled = true;
            }
        }

        private void cbJustification_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            RefreshPreviewAssembly();
        }

        /// <summary>
        /// Marking the event handled stops the Remove and Relocate menu from opening. The menu
        /// appears only while creating or editing, outside a relocate, and on a button that holds a
        /// panel.
        /// </summary>
        private void btn_ContextMenuOpening(object sender, ContextMenuEventArgs e)
        {
            try
            {
                if (PeltelinSigns.Mode == "View" || panelMode == "Relocate")
                {
                    e.Handled = true;
                    return;
                }
                var btn = (Button)e.Source;
                var location = btn.Content.ToString();
                if (!PeltelinSigns.CurAssembly.Panels.Any(a => a.Location == location))
                {
                    e.Handled = true;
                    return;
                }
            }
            catch (System.Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - {nameof(btn_ContextMenuOpening)}: {ex.Message}");
            }
        }

        /// <summary>
        /// The hidden tbMode is bound one way to PeltelinSigns.Mode. Its TextChanged event is how a
        /// mode change rebuilds the layout. Any mode other than View or Create gets the Edit
        /// layout.
        /// </summary>
        private void tbMode_TextChanged(object sender, TextChangedEventArgs e)
        {
            if (PeltelinSigns.Mode == "View") SetModeView();
            else if (PeltelinSigns.Mode == "Create") SetModeCreate();
            else SetModeEdit();
        }

        /// <summary>
        /// Setting Mode to its current value would not change the bound text, so no TextChanged
        /// event would fire. In that case the layout method is called directly.
        /// </summary>
        public void SetMode(string mode)
        {
            lastStep = string.Empty;
            tbStep.Text = string.Empty;
            if (PeltelinSigns.Mode != mode) PeltelinSigns.Mode = mode;
            else
            {
                if (PeltelinSigns.Mode == "View") SetModeView();
                else if (PeltelinSigns.Mode == "Create") SetModeCreate();
                else SetModeEdit();
            }
        }

        /// <summary>
        /// Hover handler on each item of the assembly list; sender is the ComboBoxItem and its
        /// Content is the SignAssembly.
        /// </summary>
        private void cbAssemblies_MouseMove(object sender, MouseEventArgs e)
        {
            try
            {
                var cbi = (ComboBoxItem)sender;
                var asm = (SignAssembly)cbi.Content;
                if (asm.Name == highlightedAssembly) return;
                ZoomAndHighlight.ProcessHighlight(asm.Name);
                highlightedAssembly = asm.Name;
            }
            catch (System.Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - {nameof(cbAssemblies_MouseMove)}: {ex.Message}");
            }
        }

        /// <summary>
        /// The hover highlight is cleared on close unless an assembly was just picked, and
        /// clearHighlight is armed again for the next close.
        /// </summary>
        private void cbAssemblies_DropDownClosed(object sender, EventArgs e)
        {
            highlightedAssembly = "";
            if (clearHighlight) ZoomAndHighlight.ClearHighlights();
            clearHighlight = true;
        }

        private void tbAngle_PreviewTextInput(object sender, TextCompositionEventArgs e)
        {
            try
            {
                var value = 0.0; 
                // need to use e.full text because the user can trigger more than one keystroke at a time (example: ctrl-c-v)
                // based on trial/error, this is necessary.

                var source = e.Text;
                // remove non-digits, non-minus-signs, and non-decimals
                var result = new string(source.Where(c => char.IsDigit(c) || c == '-' || c == '.').ToArray());
                if (source != result) { e.Handled = true; return; }
                if (value <= -360.0 || value >= 360.0) { e.Handled = true; return; }
            }
            catch (System.Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - {nameof(cbAssemblies_MouseMove)}: {ex.Message}");
                e.Handled = true;
            }
        }

        /// <summary>
        /// When the name box loses focus, a non-blank name is replaced by what GetNextAssemblyName
        /// returns for it.
        /// </summary>
        private void tbAssemblyName_LostFocus(object sender, RoutedEventArgs e)
        {
            try
            {
                var name = tbAssemblyName.Text;
                if (string.IsNullOrWhiteSpace(name)) return;
                tbAssemblyName.Text = PeltelinSigns.GetNextAssemblyName(name);
            }
            catch (System.Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - {nameof(tbAssemblyName_LostFocus)}: {ex.Message}");
            }
        }

        /// <summary>
        /// Starts a relocate for the panel whose button opened the context menu. The current step
        /// text is saved and the buttons are recoloured, so the next location click is handled as a
        /// swap.
        /// </summary>
        private void miRelocate_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                var mi = (MenuItem)sender;
                var cm = (ContextMenu)mi.Parent;
                var btn = (Button)cm.PlacementTarget;
                relocateLocation = btn.Content.ToString();
                lastStep = tbStep.Text;
                tbStep.Text = "Select relocate location.";
                ToolboxCommon.HighlightStep(tbStep, "Foreground.Color");
                panelMode = "Relocate";
                SetLocationButtons();
            }
            catch (System.Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - {nameof(miRelocate_Click)}: {ex.Message}");
            }
        }

        /// <summary>
        /// Closing the location popup puts the saved step text back and ends relocate mode.
        /// </summary>
        private void popupLocation_Closed(object sender, EventArgs e)
        {
            tbStep.Text = lastStep;
            panelMode = "Normal";
        }

        /// <summary>
        /// Adds or removes the "Spec" class so the class list matches what the selected app offers.
        /// When "Spec" is selected, the name list is reloaded from GetPanelNames, which is not the
        /// "name [description]" form used elsewhere.
        /// </summary>
        public void RefreshPanelDefs()
        {
            try
            {
                var applicationNames = new List<string>();
                if (cbApp.SelectedItem != null)
                {
                    var applyClasses = PeltelinSigns.appSettings.GetClasses(cbApp.SelectedItem.ToString());
                    foreach (var c in applyClasses)
                        applicationNames.Add(c);
                }
                using (Dispatcher.DisableProcessing())
                {
                    if (applicationNames.Contains("Spec") && !cbClass.Items.Contains("Spec"))
                    {
                        // The insert index is the first item that CompareTo ranks after "Spec", so
                        // with items "A" and "Z" it goes in at index 1. If no item ranks after it,
                        // it goes at the end.
                        int i = 0;
                        foreach (string item in cbClass.Items)
                        {
                            if (item.CompareTo("Spec") == 1) { break; }
                            i++;
                        }
                        cbClass.Items.Insert(i, "Spec");
                    }
                    else if (!applicationNames.Contains("Spec") && cbClass.Items.Contains("Spec"))
                    {
                        // Before "Spec" is removed, a selection of it is cleared, and the panel
                        // size and state are reset with it.
                        if (cbClass.SelectedItem != null && cbClass.SelectedItem.ToString() == "Spec")
                        {
                            cbClass.SelectedItem = null;
                            PeltelinSigns.CurPanel.PanelSize = string.Empty;
                            cbPanelState.SelectedItem = null;
                        }
                        cbClass.Items.Remove("Spec");
                    }

                    if (cbClass.SelectedItem != null && cbClass.SelectedItem.ToString() == "Spec")
                    {
                        cbName.Items.Clear();
                        foreach (var name in PeltelinSigns.appSettings.GetPanelNames(cbApp.SelectedItem.ToString(), cbClass.SelectedItem.ToString()))
                            cbName.Items.Add(name);
                        PeltelinSigns.CurPanel.PanelSize = string.Empty;
                        cbPanelState.SelectedItem = null;
                    }
                }
            }
            catch (System.Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - {nameof(RefreshPanelDefs)}: {ex.Message}");
            }
        }

        private void buttonLocation_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // The buttons are coloured before the popup opens, so it shows the current
                // occupancy.
                SetLocationButtons();
                popupLocation.IsOpen = true;
            }
            catch (System.Exception ex)
            {
                LogUtility.Log($@"{nameof(ToolboxAssembly)} - {nameof(buttonLocation_Click)}: {ex.Message}");
            }
        }

        private void cbPostCellName_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (!IsInitialized) return;
            if (cbPostCellName.SelectedItem == null) return;
            // The picked cell name becomes the post's block name, and the post preview is redrawn.
            PeltelinSigns.CurAssembly.Post.BlockName = cbPostCellName.SelectedItem.ToString();
            RefreshPreviewPost();
        }

        #endregion UI Interface Methods

        /// <summary>
        /// Sets the angle box from two picked points. The angle from the first point to the second
        /// is converted to degrees, truncated toward zero by the int cast, and moved into 0 to 359.
        /// Points (0,0) and (0,-1) give -90, which is stored as 270. Tag keeps the raw radians,
        /// -1.5708 here, without that adjustment.
        /// </summary>
        private void ImageAngleByTwoPoints_MouseDown(object sender, MouseButtonEventArgs e)
        {
            using (Transaction tr = Active.Database.TransactionManager.StartTransaction())
            {
                Autodesk.AutoCAD.Geometry.Point3d pt = GetPoint(tr, "Select first point");
                Autodesk.AutoCAD.Geometry.Point3d pt2 = GetPoint(tr, "Select second point");
                int radius = (int)(Math.Atan2((pt2.Y - pt.Y), (pt2.X - pt.X)) * 180 / Math.PI);
                if( radius < 0) radius = 360 + radius;
                tbAngle.Text = radius.ToString();
                tbAngle.Tag = Math.Atan2((pt2.Y - pt.Y), (pt2.X - pt.X));
            }
        }

        /// <summary>
        /// Prompts on the editor with the given message and returns the picked point.
        /// </summary>
        private Autodesk.AutoCAD.Geometry.Point3d GetPoint(Transaction tran, string message)
        {
            Autodesk.AutoCAD.EditorInput.PromptPointOptions options = new Autodesk.AutoCAD.EditorInput.PromptPointOptions(message);
            Autodesk.AutoCAD.EditorInput.PromptPointResult result = Active.Editor.GetPoint(options);
            return result.Value;
        }

        private void ImageAlignment_MouseDown(object sender, MouseButtonEventArgs e)
        {
            Curve curve = null;
            // A local with the same name as the field receives the pick. The field is overwritten
            // afterwards, and becomes null when no alignment was chosen.
            Alignment selAlignment = null;
            string entMessage = "";
            PomptUserForEntity(ref curve, ref selAlignment, ref entMessage);
            this.selAlignment = selAlignment;
        }

        private void ImageRefresh_MouseDown(object sender, MouseButtonEventArgs e)
        {
             AlignmentUtility.SetAlignmentNames( this);
        }

        /// <summary>
        /// Asks the user to pick an entity and returns it through curve. When it is an alignment,
        /// it is also returned through selAlignment and named in cbAlignment. The object must cast
        /// to Curve, or the method reports that and returns early.
        /// </summary>
        public void PomptUserForEntity(ref Curve curve, ref Alignment selAlignment, ref string entMessage)
        {
            Autodesk.AutoCAD.ApplicationServices.Document doc = Active.Document;

            using (doc.LockDocument())
            {
                using (Transaction trans = Active.Document.TransactionManager.StartTransaction())
                {
                    string message = "Select an object";
                    SelectedEntity selEntity = PromptForEntityEndingEventHandler.GetEntity(doc, trans, message);
                    if (selEntity is null)
                    {
                        Active.InfoMessage("No entity selected, or selected entity could not be processed.");
                        trans.Dispose();
                        return;
                    }
                    entMessage = selEntity.Message;
                    curve = selEntity.SelectedObject as Curve;
                    if (curve is null)
                    {
                        Active.InfoMessage("Selected entity could not be converted to curve.");
                        trans.Dispose();
                        return;
                    }
                    Active.InfoMessage($@"Curve Type = " + curve.GetType().ToString());
                    // The check is on the runtime type name in lower case, so any type whose full
                    // name contains ".alignment" is treated as an alignment.
                    if (curve.GetType().ToString().ToLower().Contains(".alignment"))
                    {
                        selAlignment = (Alignment)curve;
                        // Selecting the alignment by name raises Alignment_SelectionChanged, which
                        // saves it as the active alignment setting.
                        cbAlignment.SelectedItem = selAlignment.Name;
                    }
                    Active.InfoMessage($@"Selected {entMessage}");
                    curve.Highlight();
                    trans.Commit();
                }
            }
        }

        private void Alignment_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (!IsInitialized) return;
            // Each choice is written to the user settings and saved straight away, so it carries
            // over to the next session.
            if (cbAlignment.SelectedItem != null) {
                Settings.Default.userActiveAlignmentName = cbAlignment.SelectedItem.ToString();
                Settings.Default.Save();
            }
        }

        /// <summary>
        /// Opens the pay item picker as a modal dialog. Only an OK result changes the post: the
        /// item's Description goes into PayItem and its Id into PayName.
        /// </summary>
        private void buttonPayItem_Click(object sender, RoutedEventArgs e) {
            var payItemsDb = new PayItemDatabaseWindow("Signing");
            payItemsDb.ShowDialog();
            if (payItemsDb.DialogResult == true) {
                PeltelinSigns.CurAssembly.Post.PayItem = payItemsDb.SelectedPayItem2.attributes.Description;
                PeltelinSigns.CurAssembly.Post.PayName = payItemsDb.SelectedPayItem2.attributes.Id;
            }
        }

        private void RemovePayItem_Click(object sender, RoutedEventArgs e) {
            // Removes the pay item at the list view's selected index, which is -1 when nothing is
            // selected.
            PayItemSelectionEvents.RemovePayItem(payItemsListView.SelectedIndex);
        }

        private void AppendPayItem_Click(object sender, RoutedEventArgs e) {
            PayItemSelectionEvents.AppendPayItem();
        }

        /// <summary>
        /// A rotation change redraws all three previews, once the control has finished loading.
        /// </summary>
        private void cbPanelRotation_SelectionChanged(object sender, SelectionChangedEventArgs e) {
            if (!IsInitialized) return;
            RefreshPreviews();
        }

    }


}
